''' <summary>
''' How <see cref="SolidDocMgrDocument.GetPreviewBytes"/> reads a document's preview.
''' </summary>
<Flags>
Public Enum PreviewOptions
    ''' <summary>
    ''' The PNG preview.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' The bitmap preview instead of the PNG one.
    ''' </summary>
    Bitmap = 1
    ''' <summary>
    ''' When the preview asked for is missing, the other format.
    ''' </summary>
    FormatFallback = 2
End Enum
