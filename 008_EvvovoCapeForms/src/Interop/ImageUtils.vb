Namespace Interop
''' <summary>
''' Converts OLE pictures (IPictureDisp, as COM servers hand out previews) into images; this
''' needs OLE on Windows.
''' </summary>
Public NotInheritable Class ImageUtils
	Inherits AxHost

	Private Sub New()
		MyBase.New(Guid.Empty.ToString())
	End Sub

	Public Shared Function GetImageFromOlePicture(picture As Object) As Image
		Return AxHost.GetPictureFromIPictureDisp(picture)
	End Function
End Class
End Namespace
