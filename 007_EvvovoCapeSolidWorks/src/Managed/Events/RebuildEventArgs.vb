' Event data for a rebuild that carries the feature where it stops. Reading StopFeature is
' recorded, so code in the same assembly can tell whether a handler used it.
Imports SolidWorks.Interop.sldworks

Namespace Managed.Events
    Public Class RebuildEventArgs
        Inherits EventArgs

        Private _stopFeature As Feature
        Private _wasFeatureAccessed As Boolean

        Public ReadOnly Property StopFeature() As Feature
            Get
                ' Any read of the getter sets the flag, including one from logging or a debugger.
                _wasFeatureAccessed = True
                Return _stopFeature
            End Get
        End Property

        Friend ReadOnly Property WasFeatureAccessed As Boolean
            Get
                Return _wasFeatureAccessed
            End Get
        End Property

        Private ReadOnly Property IsRollback As Boolean
            Get
                ' True when a stop feature was passed in; Nothing means no rollback.
                Return _stopFeature IsNot Nothing
            End Get
        End Property

        Public Sub New(ByVal stopFeature As Feature)
            _stopFeature = stopFeature
        End Sub
    End Class
End Namespace
