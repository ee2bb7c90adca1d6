''' <summary>
''' Both ISWApplication and ISWDocument implement this, so the same calls work on whichever object
''' the caller holds. The overload is chosen by the enum type of the preference argument. Each value
''' must therefore be passed with the enum that matches its kind: string, double, integer, toggle or
''' string list. The string, double and integer setters return a Boolean result. The toggle and
''' string-list setters are Subs and report no outcome, so callers can only confirm those changes by
''' reading the preference back.
''' </summary>
Public Interface ISolidPreferenceHandler

#Region "Preference"
    ''' <summary>
    ''' Gets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference of interest.</param>
    ''' <returns></returns>
    Overloads Function GetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceStringValue_e) As String

    ''' <summary>
    ''' Gets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference of interest.</param>
    ''' <returns></returns>
    Overloads Function GetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceDoubleValue_e) As Double

    ''' <summary>
    ''' Gets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference of interest.</param>
    ''' <returns></returns>
    Overloads Function GetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceIntegerValue_e) As Integer

    ''' <summary>
    ''' Gets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference of interest.</param>
    ''' <returns></returns>
    Overloads Function GetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceToggle_e) As Boolean

    ''' <summary>
    ''' Gets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference of interest.</param>
    ''' <returns></returns>
    Overloads Function GetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceStringListValue_e) As IEnumerable(Of String)

    ''' <summary>
    ''' Sets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference to set</param>
    ''' <param name="value">Value for preference.</param>
    ''' <returns></returns>
    Overloads Function SetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceStringValue_e, ByVal value As String) As Boolean

    ''' <summary>
    ''' Sets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference to set</param>
    ''' <param name="value">Value for preference.</param>
    ''' <returns></returns>
    Overloads Function SetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceDoubleValue_e, ByVal value As Double) As Boolean

    ''' <summary>
    ''' Sets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference to set</param>
    ''' <param name="value">Value for preference.</param>
    ''' <returns></returns>
    Overloads Function SetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceIntegerValue_e, ByVal value As Integer) As Boolean

    ''' <summary>
    ''' Sets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference to set</param>
    ''' <param name="value">Value for preference.</param>
    Overloads Sub SetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceToggle_e, ByVal value As Boolean)

    ''' <summary>
    ''' Sets the specified preference.
    ''' </summary>
    ''' <param name="preference">Preference to set</param>
    ''' <param name="value">Value for preference.</param>
    Overloads Sub SetPreference(ByVal preference As Global.SolidWorks.Interop.swconst.swUserPreferenceStringListValue_e, ByVal value As IEnumerable(Of String))

#End Region
End Interface
