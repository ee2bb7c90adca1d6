' Logging contract in which a session start returns an integer id that the keep-alive and end
' calls then take.
Namespace Util
Public Interface IAppLogger
    Sub Log(key As String, text1 As String, text2 As String)
    Sub LogApplicationStart(name As String)
    Function LogApplicationSessionStart(name As String) As Integer
    Sub LogApplicationSessionKeepAlive(sessionId As Integer)
    Sub LogApplicationSessionEnd(sessionId As Integer)
End Interface
End Namespace
