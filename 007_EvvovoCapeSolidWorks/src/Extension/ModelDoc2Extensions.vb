Imports System.Runtime.InteropServices
Imports log4net
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Evvovo.Cape.Util
Imports System.Globalization

Namespace Extension
    Public Module ModelDoc2Extensions
        Private ReadOnly _log As ILog = CapeLog.GetLogger(GetType(ModelDoc2Extensions))

        ''' <summary>
        ''' Saves the model.
        ''' </summary>
        Public Function SaveModel(model As ModelDoc2) As Boolean
            Dim errorLvl As Integer = 0, warningLvl As Integer = 0

            ' Silent suppresses dialogs and AvoidRebuildOnSave skips the rebuild. The error and
            ' warning codes are only logged.
            If Not model.Save3(CInt(swSaveAsOptions_e.swSaveAsOptions_Silent) Or
                               CInt(swSaveAsOptions_e.swSaveAsOptions_AvoidRebuildOnSave), errorLvl, warningLvl) Then
                _log.ErrorFormat("Failed to save document '{0}' after setting custom properties. Got error = {1}, warning = {2}.",
                                 model.GetPathName(), errorLvl, warningLvl)
                Return False
            End If

            Return True
        End Function


        ''' <summary>
        ''' Sets a custom property for the model instance as well as for all
        ''' configurations.
        ''' </summary>
        ''' <param name="model">The model to operate on.</param>
        ''' <param name="propertyName">Name of the custom property.</param>
        ''' <param name="value">Value of the custom property.</param>
        ''' <returns>
        ''' True if at least one <see cref="IProperty"/> (i.e. the model itself
        ''' or one of the configurations) was modified, false otherwise.
        ''' </returns>
        Public Function SetPropertyForAllConfigs(model As ModelDoc2, propertyName As String, value As Integer) As Boolean
            ' Uses the invariant culture, so -1234 is always written as "-1234" whatever the
            ' locale.
            Return SetPropertyForAllConfigs(model, propertyName, value.ToString(CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' Sets a custom property for the model instance as well as for all
        ''' configurations.
        ''' </summary>
        ''' <param name="model">The model to operate on.</param>
        ''' <param name="propertyName">Name of the custom property.</param>
        ''' <param name="value">Value of the custom property.</param>
        ''' <returns>
        ''' True if at least one <see cref="IProperty"/> (i.e. the model itself
        ''' or one of the configurations) was modified, false otherwise.
        ''' </returns>
        Public Function SetPropertyForAllConfigs(model As ModelDoc2, propertyName As String, value As String) As Boolean
            Dim modelExt As ModelDocExtension = model.Extension
            Dim propMgr As CustomPropertyManager

            ' First, set the property for the model itself. i.e. the active / current configuration.
            propMgr = modelExt.CustomPropertyManager(String.Empty)
            ' An empty configuration name addresses the document-level properties.
            Dim result As Boolean = SetProperty(propMgr, propertyName, value)
            Marshal.ReleaseComObject(propMgr)

            ' Then set the property for all remaining configurations.
            Dim configurationNames As String() = CType(model.GetConfigurationNames(), String())
            ' Without configuration names, only the document-level property is set. Names come
            ' straight from the model, so "_flexible" configurations are included.
            If configurationNames IsNot Nothing Then
                For Each configurationName As String In configurationNames
                    propMgr = modelExt.CustomPropertyManager(configurationName)
                    ' The result stays True once any manager reports a change. A later unchanged
                    ' configuration cannot reset it.
                    If SetProperty(propMgr, propertyName, value) Then result = True
                    Marshal.ReleaseComObject(propMgr)
                Next
            End If

            ' The extension is released only after all property managers taken from it are done.
            Marshal.ReleaseComObject(modelExt)
            Return result
        End Function

    End Module
End Namespace
