' Writes and reads text custom properties through a SolidWorks CustomPropertyManager. SetProperty
' first reads the current raw value with GetProperty and skips the write when nothing would
' change. Otherwise it adds or replaces a non-empty value, or deletes the property when the value
' is empty. Both functions work on whichever manager the caller passes, so the same code serves
' document-level and per-configuration properties.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Evvovo.Cape.Util
Imports log4net

Namespace Extension
    Public Module CustomPropertyManagerExtensions
        Private ReadOnly _log As ILog = CapeLog.GetLogger(GetType(CustomPropertyManagerExtensions))

        Public Function SetProperty(propMgr As CustomPropertyManager, propertyName As String, value As String) As Boolean
            ' Only update the property it the new value differs from the old one.
            If GetProperty(propMgr, propertyName) = value Then
                _log.DebugFormat("Not changing custom property '{0}' to '{1}' because the value was not changed.", propertyName, value)
                Return False
            End If

            If Not String.IsNullOrEmpty(value) Then
                Const PropertyType As swCustomInfoType_e = swCustomInfoType_e.swCustomInfoText
                ' ReplaceValue overwrites an existing property of the same name instead of failing
                ' on it; any result other than AddedOrChanged is logged and reported as False.
                Const Options As Integer = swCustomPropertyAddOption_e.swCustomPropertyReplaceValue
                Dim result As swCustomInfoAddResult_e = propMgr.Add3(propertyName, PropertyType, value, Options)
                If result <> swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged Then
                    _log.ErrorFormat("Failed to set custom property '{0}' to '{1}'. SolidWorks reported {2}.",
                                     propertyName, value, result.ToString())
                    Return False
                End If

            Else
                ' The delete result only decides whether a debug line is logged; the function
                ' returns True whether or not anything was removed.
                If propMgr.Delete2(propertyName) = swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged Then
                    _log.DebugFormat("Have removed the custom property '{0}'.", propertyName)
                End If
            End If

            Return True
        End Function

        Public Function GetProperty(propMgr As CustomPropertyManager, propertyName As String) As String
            Dim resolvedValue As String = Nothing, value As String = Nothing, wasResolved As Boolean

            ' Returns the raw, unresolved text in value, not resolvedValue, and every result other
            ' than NotPresent counts as found.
            If propMgr.Get5(propertyName, True, value, resolvedValue, wasResolved) <> swCustomInfoGetResult_e.swCustomInfoGetResult_NotPresent Then
                Return value
            Else
                Return Nothing
            End If
        End Function

    End Module
End Namespace
