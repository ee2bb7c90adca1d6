Imports System.IO
Imports Evvovo.Cape.Common.Data
Imports Evvovo.Cape.SolidWorks.DocumentManager
Imports Evvovo.Cape.SolidWorks.DocumentManager.Util
Imports SolidWorks.Interop.swconst

''' <summary>
''' Sharing the "Runtime" xUnit collection keeps this class from running in parallel with the other
''' classes in that collection.
''' </summary>
<Collection("Runtime")>
Public Class DocumentManagerTest
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for every test, so each test gets its own directory and
    ''' manager.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "cape-dm-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _manager As New SolidDocumentManager()

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    ''' <summary>
    ''' Runs after every test. It disposes the manager first and then deletes the directory and
    ''' everything in it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.Dispose()
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Writes a document as the SolidWorks stand-in saves it.
    ''' </summary>
    Private Function Write(name As String, ParamArray lines As String()) As String
        ' The local named path hides the Path type in Visual Basic, which ignores case, so the
        ' type needs its full name here.
        Dim path As String = System.IO.Path.Combine(_dir, name)
        ' Each document starts with the same header line, followed by the given lines, one per
        ' line.
        File.WriteAllLines(path, {"SolidWorks stand-in document"}.Concat(lines))
        Return path
    End Function

    Private Function Component(path As String) As String
        ' Builds one component line: the path, then a bar and a fixed list of numbers. Tests
        ' compare saved files against this exact text, so the format must stay in step with what
        ' saving writes.
        Return "Component: " & path & "|1,0,0,0,1,0,0,0,1,0,0,0,1,0,0,0"
    End Function

    <Fact>
    Public Sub DocumentsOpenReadOnlyAndClose()
        ' Two configurations are listed, and the active one reported is the first, "Default".
        Dim part = Write("a.sldprt", "Type: swDocPART", "Version: 1", "Configuration: Default", "Configuration: Long")
        ' Opening with True is read-only, which is why Save throws here. A document opened with
        ' False can be saved later.
        Using document = _manager.OpenDocument(part, True)
            Assert.Equal(swDocumentTypes_e.swDocPART, document.GetDocumentType())
            Assert.Equal({"Default", "Long"}, document.GetConfigurationNames())
            Assert.Equal("Default", document.GetActiveConfigurationName())
            Assert.Throws(Of SolidWorkDocMgrSaveException)(Sub() document.Save())
            ' Close is called explicitly and then again through Dispose at End Using, so closing
            ' twice must not throw.
            document.Close()
        End Using
        ' A missing file is reported as SolidWorkDocMgrOpenException, not as a file-not-found
        ' error.
        Assert.Throws(Of SolidWorkDocMgrOpenException)(Function() _manager.OpenDocument(System.IO.Path.Combine(_dir, "missing.sldasm"), True))
        Dim drawing = Write("d.slddrw", "Type: swDocDRAWING", "Sheet: Sheet1|8")
        Using document = _manager.OpenDocument(drawing, True)
            Assert.Equal(CType(8, swDwgPaperSizes_e), document.GetSheetFormat())
        End Using
        ' This drawing has no Sheet line. Its size must come from the "SW-Sheet Format Size"
        ' property instead, which is read for "Sheet1" as 6.
        Dim oldDrawing = Write("old.slddrw", "Type: swDocDRAWING", "Property: |SW-Sheet Format Size|30|A4")
        Using document = _manager.OpenDocument(oldDrawing, True)
            Assert.Equal(CType(6, swDwgPaperSizes_e), document.GetSheetFormat("Sheet1"))
        End Using
    End Sub

    <Fact>
    Public Sub DependenciesFollowComponentsVirtualOnesAndMissingFiles()
        Dim leaf = Write("leaf.sldprt", "Type: swDocPART")
        Dim inner = Write("inner.sldasm", "Type: swDocASSEMBLY", Component(leaf))
        Dim virtualComponent = Write("Part1^top.sldprt", "Type: swDocPART")
        Dim missing = System.IO.Path.Combine(_dir, "gone.sldprt")
        ' "top" references three components: "inner", which in turn references "leaf"; a virtual
        ' component whose file name holds "^"; and a path that does not exist.
        Dim top = Write("top.sldasm", "Type: swDocASSEMBLY", Component(inner), Component(virtualComponent), Component(missing))
        Using document = _manager.OpenDocument(top, True)
            ' The virtual component is left out of Files and only raises
            ' ContainsVirtualComponents. The missing file is still listed. "leaf" does not appear
            ' while the virtual file is on disk.
            Dim result = document.GetDependencies2(True, True)
            ' The order of the result is not relied on, so it is sorted first: "gone" < "inner" <
            ' "leaf".
            Assert.Equal({missing, inner}, result.Files.OrderBy(Function(f) f).ToArray())
            Assert.True(result.ContainsVirtualComponents)
            Dim flat = document.GetDependencies(False, False)
            Assert.Equal(2, flat.Count)
        End Using
        ' Once the virtual file is deleted, the same call also reports "leaf", which is reached
        ' through "inner".
        File.Delete(virtualComponent)
        Using document = _manager.OpenDocument(top, True)
            Dim result = document.GetDependencies2(True, True)
            Assert.Contains(leaf, result.Files)
            Assert.Equal({missing, inner, leaf}, result.Files.OrderBy(Function(f) f).ToArray())
        End Using
        Using document = _manager.OpenDocument(inner, True)
            Assert.Equal(inner, document.Path)
            Dim dataFile = document.GetXmlDataFile()
            Dim references As New List(Of String)
            Dim transitive As Boolean
            ' Fills the list with the direct references of "inner", which is only "leaf".
            dataFile.GetReferences(True, False, references, New Dictionary(Of String, String), transitive)
            Assert.Equal({leaf}, references)
        End Using
    End Sub

    <Fact>
    Public Sub RedirectedReferencesAreSavedInTheCopy()
        Dim leaf = Write("leaf.sldprt", "Type: swDocPART")
        Dim moved = Write("moved.sldprt", "Type: swDocPART")
        Dim top = Write("top.sldasm", "Type: swDocASSEMBLY", Component(leaf))
        Dim copy = System.IO.Path.Combine(_dir, "copy.sldasm")
        Using document = _manager.OpenDocument(top, True)
            ' The redirect is recorded keyed by the old path and can be read back before any save.
            document.ReplaceReference(leaf, moved)
            Assert.Equal(moved, document.GetReplacedReferences()(leaf))
            ' SaveAs works on a read-only document and writes the redirected component line into
            ' the copy. The original file keeps its old line.
            document.SaveAs(copy)
            document.Close()
        End Using
        Assert.Contains(Component(moved), File.ReadAllLines(copy))
        Assert.Contains(Component(leaf), File.ReadAllLines(top))
        ' Opened writable this time, so Save succeeds.
        Using document = _manager.OpenDocument(copy, False)
            Assert.Equal({moved}, document.GetDependencies())
            document.Save()
        End Using
    End Sub

    <Fact>
    Public Sub CustomPropertiesOfTheDocumentAndItsConfigurations()
        Dim part = Write("p.sldprt", "Type: swDocPART", "Configuration: Default", "Configuration: Long")
        Using document = _manager.OpenDocument(part, False)
            document.SetCustomProperty("Length", 12.5)
            ' Stored with False, so only a lookup that also passes False finds it. The default
            ' lookup returns Nothing.
            document.SetCustomProperty("Secret", "x", False)
            document.SetCustomPropertyOnConfig("Long", "Painted", True)
            ' The value is cleared and then set again, and what is read back later is the final
            ' True.
            document.SetCustomPropertyOnConfig("Long", "Painted", CType(Nothing, String))
            document.SetCustomPropertyOnConfig("Long", "Painted", True)
            ' Returns True when it writes, and False on the repeat because the value is already
            ' "Oak". The value also becomes readable at document level, not only per
            ' configuration.
            Assert.True(document.SetCustomPropertyForAllConfigs("Material", "Oak"))
            Assert.False(document.SetCustomPropertyForAllConfigs("Material", "Oak"))
            ' A record over configuration "Default". Its values are read back after reopening,
            ' even though the document is never saved explicitly.
            Dim record As IUpdatableNamedDataRecord = New DocMgrConfigRecord(document, "Default")
            record.SetInt32("Count", 3)
            ' 5000000000 exceeds Int32.MaxValue (2147483647), so the round trip checks that the
            ' 64-bit value is not truncated.
            record.SetInt64("Big", 5000000000L)
            record.Save()
        End Using
        Using document = _manager.OpenDocument(part, True)
            Assert.Equal(12.5, document.GetCustomPropertyAsDouble("Length"))
            Assert.Equal("x", document.GetCustomProperty("Secret", False))
            Assert.Null(document.GetCustomProperty("Secret"))
            Assert.Equal(True, document.GetCustomPropertyOnConfigAsBoolean("Long", "Painted"))
            Assert.Equal("Oak", document.GetCustomPropertyOnConfig("Long", "Material"))
            Assert.Equal("Oak", document.GetCustomProperty("Material"))
            Assert.Equal(3, DirectCast(New DocMgrConfigRecord(document, "Default"), INamedDataRecord).GetInt32("Count"))
            Assert.Equal(5000000000L, DirectCast(New DocMgrConfigRecord(document, "Default"), INamedDataRecord).GetInt64("Big"))
            ' An unknown configuration name is rejected with ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() document.SetCustomPropertyOnConfig("None", "a", "b"))
        End Using
    End Sub

    <Fact>
    Public Sub PreviewsFallBackToTheOtherFormat()
        ' Encodes a real 4 by 4 PNG, so GetPreview can decode the bytes and check the size.
        Dim png As Byte()
        Using bitmap As New Bitmap(4, 4), stream As New MemoryStream()
            bitmap.Save(stream, Imaging.ImageFormat.Png)
            png = stream.ToArray()
        End Using
        Dim withPng = Write("png.sldprt", "Type: swDocPART", "Preview: png|" & Convert.ToBase64String(png))
        ' The "bmp" tag carries the same PNG bytes, so only the tag differs between the two files.
        Dim withBmp = Write("bmp.sldprt", "Type: swDocPART", "Preview: bmp|" & Convert.ToBase64String(png))
        Using document = _manager.OpenDocument(withPng, True)
            ' With None, bytes come back only when the stored tag matches the default format.
            ' Asking for Bitmap on a PNG-tagged preview gives Nothing.
            Assert.Equal(png, document.GetPreviewBytes(PreviewOptions.None))
            Assert.Equal(New Size(4, 4), document.GetPreview().Size)
            Assert.Null(document.GetPreviewBytes(PreviewOptions.Bitmap))
        End Using
        Using document = _manager.OpenDocument(withBmp, True)
            Assert.Null(document.GetPreviewBytes(PreviewOptions.None))
            ' FormatFallback returns the preview stored in the other format when the requested one
            ' is absent.
            Assert.Equal(png, document.GetPreviewBytes(PreviewOptions.FormatFallback))
        End Using
    End Sub

#Disable Warning BC40000
    ''' <summary>
    ''' BC40000 is the Visual Basic obsolete-member warning, and it is disabled around this test
    ''' because the test uses SolidDocumentManagerApplication.
    ''' </summary>
    <Fact>
    Public Sub ObsoleteApplicationReadsPropertiesVersionAndPreviews()
        Dim part = Write("o.sldprt", "Type: swDocPART", "Version: 7", "Property: |Name|30|Leg")
        Using application As New SolidDocumentManagerApplication()
            Assert.Equal("Leg", application.GetCustomProperty(part, "Name", Global.SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType.swDmCustomInfoText))
            Assert.Null(application.GetCustomProperty(part, "Other", Global.SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType.swDmCustomInfoText))
            ' The version is read from the "Version: 7" line.
            Assert.Equal(7, application.GetDocumentVersion(part))
            Assert.Null(application.GetPreview(part, True))
            ' Unlike OpenDocument, this class reports a missing file as FileNotFoundException.
            Assert.Throws(Of FileNotFoundException)(Function() application.GetCustomProperty(System.IO.Path.Combine(_dir, "x.sldprt"), "Name", Global.SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType.swDmCustomInfoText))
        End Using
    End Sub
#Enable Warning BC40000
End Class
