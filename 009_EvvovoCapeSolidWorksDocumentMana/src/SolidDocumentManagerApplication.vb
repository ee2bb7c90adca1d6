Imports System.Drawing
Imports System.IO
Imports Evvovo.Cape.Forms.Interop
Imports SwDmApp = SolidWorks.Interop.swdocumentmgr

''' <summary>
''' Kapselt die SolidWorks Document Manager-Anwendung.
''' </summary>
<Obsolete("Obsolet. Verwenden Sie stattdessen die Klasse SolidDocMgr.")>
Public Class SolidDocumentManagerApplication
    Implements IDisposable

    Private _dmApplication As SwDmApp.ISwDMApplication


    Public Sub New()
        'Wir kapseln das Document Manager-Objekt
        _dmApplication = DocMgrFactory.Create()
    End Sub

    ''' <summary>
    ''' Liefert die Instanz der Document-Manager-Anwendung
    ''' </summary>
    Public ReadOnly Property DMApplication As SwDmApp.ISwDMApplication
        Get
            Return _dmApplication
        End Get
    End Property


    ''' <summary>
    ''' Liest die benutzerdefinierten Eigenschaften eines Solid Works Modells.
    ''' </summary>
    ''' <param name="modelPath">Verzeichnispfad inklusive Dateiname für das Modell.</param>
    ''' <param name="propertyName">Name der benutzerdefinierten Eigenschaft.</param>
    ''' <param name="propertyType">Typ der benutzerdefinierten Eigenschaft.</param>
    ''' <returns>Liefert den Wert der benutzerdefinierten Eigenschaft als String.</returns>
    Public Function GetCustomProperty(modelPath As String, propertyName As String, propertyType As SwDmApp.SwDmCustomInfoType) As String
        ' PropType als Referenz zurueckgegeben

        If String.IsNullOrEmpty(modelPath) Then
            Throw New ArgumentNullException(NameOf(modelPath))
        End If

        If String.IsNullOrEmpty(propertyName) Then
            Throw New ArgumentNullException(NameOf(propertyName))
        End If

        ' Modell auf Vorhandensein pruefen
        If Not File.Exists(modelPath) Then
            Throw New FileNotFoundException(My.Resources.CouldntFindDocMgrModel, modelPath)
        End If

        ' Model oeffnen
        Dim swDmDocOpenError As SwDmApp.SwDmDocumentOpenError
        Dim objDmDoc As SwDmApp.ISwDMDocument
        ' Unknown type lets the Document Manager pick part, assembly or drawing from the file
        ' itself. True allows opening read-only.
        objDmDoc = _dmApplication.GetDocument(modelPath, SwDmApp.SwDmDocumentType.swDmDocumentUnknown, True, swDmDocOpenError)
        If objDmDoc Is Nothing Then
            Throw New SolidWorkDocMgrOpenException(modelPath, swDmDocOpenError)
        End If

        ' pruefen, ob die gesuchte benutzerdefinierte Eigenschaft als benutzerdefinierte Eigenschaft vorhanden ist
        Dim propValue As String
        Dim docPropNames As String()
        docPropNames = objDmDoc.GetCustomPropertyNames
        If Not docPropNames Is Nothing Then
            ' Array.IndexOf compares names case-sensitively. An absent name, or a document
            ' without custom properties, returns Nothing instead of throwing.
            If Array.IndexOf(docPropNames, propertyName) >= 0 Then
                propValue = objDmDoc.GetCustomProperty(propertyName, propertyType)
            Else
                propValue = Nothing
            End If
        Else
            propValue = Nothing
        End If
        objDmDoc.CloseDoc()
        ' FinalReleaseComObject drops every runtime reference to the document, so objDmDoc
        ' must not be touched after this.
        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objDmDoc)

        Return propValue
    End Function

    ''' <summary>
    ''' Liest eine benutzerdefinierte Eigenschaft eines SolidWorks-Modells. Die Methode ermittelt
    ''' automatisch den Typ der Eigenschaft.
    ''' </summary>
    ''' <param name="modelPath">Modellpfad und Modellname</param>
    ''' <param name="propertyName">Name der benutzerdefinierten Eigenschaft</param>
    Public Function GetCustomProperty(modelPath As String, propertyName As String) As String
        ' Nothing becomes the enum's zero value here.
        Return GetCustomProperty(modelPath, propertyName, Nothing)
    End Function

    ''' <summary>
    ''' Liefert eine Vorschau als <see cref="Image"/> aus einer SolidWorks-Datei.
    ''' </summary>
    ''' <param name="path">Dateipfad</param>
    ''' <param name="fallbackToBmp">Wenn <code>True</code> kann als Fallback auch
    ''' eine BMP-Vorschau akzeptiert werden</param>
    ''' <returns>Liefert eine Bildvorschau oder <code>Nothing</code>,
    ''' wenn es keine gültige und akzeptierte Vorschau gibt.</returns>
    Public Function GetPreview(path As String, fallbackToBmp As Boolean) As Image
        Dim error1 As SwDmApp.SwDmDocumentOpenError
        Dim document As SwDmApp.SwDMDocument12 = _dmApplication.GetDocument(path, SwDmApp.SwDmDocumentType.swDmDocumentUnknown, True, error1)
        If Not document Is Nothing Then
            Try
                Dim err1 As SwDmApp.SwDmPreviewError
                ' PNG is tried first. The preview error code is not inspected; only whether a
                ' picture came back decides.
                Dim o As Object = document.GetPreviewPNGBitmap(err1)

                If Not o Is Nothing Then
                    Return ImageUtils.GetImageFromOlePicture(o)
                End If

                ' BMP is accepted only when the caller allows it, otherwise the result is
                ' Nothing.
                If fallbackToBmp Then
                    o = document.GetPreviewBitmap(err1)

                    If Not o Is Nothing Then
                        Return ImageUtils.GetImageFromOlePicture(o)
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If

            Finally
                ' Runs on every return path, including when image conversion throws, so the
                ' file is closed and the COM reference released.
                document.CloseDoc()
                Runtime.InteropServices.Marshal.FinalReleaseComObject(document)
            End Try
        Else
            Return Nothing
        End If
    End Function

    Public Function GetDocumentVersion(path As String) As Integer
        ' Checked before opening so that a bad path surfaces as a standard .NET exception, not
        ' as a Document Manager error code.
        If path Is Nothing Then
            Throw New ArgumentNullException(NameOf(path))
        End If

        If path.Length = 0 Then
            Throw New ArgumentException("Path is empty.", NameOf(path))
        End If

        If Not File.Exists(path) Then
            Throw New FileNotFoundException("SolidWorks document not found.", path)
        End If

        Dim err1 As SwDmApp.SwDmDocumentOpenError
        Dim document As SwDmApp.SwDMDocument12 = _dmApplication.GetDocument(path, SwDmApp.SwDmDocumentType.swDmDocumentUnknown, True, err1)
        ' Either a nonzero open error or a Nothing document counts as failure, and the error
        ' code goes into the exception message.
        If err1 <> 0 OrElse document Is Nothing Then
            Throw New SolidWorkDocMgrOpenException(path, err1)
        Else
            Try
                Dim version As Integer = document.GetVersion()
                document.CloseDoc()
                Return version
            Finally
                ' Release runs even when GetVersion throws.
                Runtime.InteropServices.Marshal.FinalReleaseComObject(document)
            End Try
        End If
    End Function

    Private _disposedValue As Boolean ' So ermittelt man überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Makes repeated Dispose calls do nothing. After disposal, DMApplication returns
        ' Nothing.
        If Not _disposedValue Then
            If Not _dmApplication Is Nothing Then
                ' Decrements the reference once, unlike the FinalReleaseComObject used for
                ' documents.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(_dmApplication)
                _dmApplication = Nothing
            End If
        End If
        _disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
