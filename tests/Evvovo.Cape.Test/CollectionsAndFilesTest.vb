Imports System.IO
Imports Evvovo.Cape.IO
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.Util.Collections

Public Class CollectionsAndFilesTest

    ''' <summary>
    ''' Keys each string by its first character, so "apple" and "avocado" share the key "a". An
    ''' empty string has no first character, and Substring throws ArgumentOutOfRangeException for
    ''' it.
    ''' </summary>
    Private Class NamedItems
        Inherits KeyedCollectionEx(Of String, String)

        Protected Overrides Function GetKeyForItem(item As String) As String
            Return item.Substring(0, 1)
        End Function
    End Class

    <Fact>
    Public Sub KeyedAndEmptyCollections()
        Dim items As New NamedItems()
        items.AddRange({"apple", "banana"})
        Dim found As String = Nothing
        Assert.True(items.TryGetValue("b", found))
        Assert.Equal("banana", found)
        ' A failed lookup resets the output to Nothing, even though it held "banana" after the
        ' previous call.
        Assert.False(items.TryGetValue("c", found))
        Assert.Null(found)
        ' "cherry" gets the new key "c", but "avocado" repeats the key "a" of "apple", so the
        ' batch fails with ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() items.AddRange({"cherry", "avocado"}))
        ' The count of 3 shows that the batch is not rolled back: "cherry" was added before the
        ' duplicate failed, and it stays.
        Assert.Equal(3, items.Count)

        ' The empty singletons act like ordinary empty collections. Reads fail the same way a
        ' filled collection fails on a missing index or key, and writes throw
        ' NotSupportedException.
        Assert.Empty(EmptyList(Of Integer).Instance)
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() EmptyList(Of Integer).Instance.Item(0))
        Assert.Throws(Of NotSupportedException)(Sub() EmptyList(Of Integer).Instance.Add(1))
        Dim value As Integer
        Assert.False(EmptyDictionary(Of String, Integer).Instance.TryGetValue("a", value))
        Assert.Throws(Of KeyNotFoundException)(Function() EmptyDictionary(Of String, Integer).Instance.Item("a"))
        ' An empty set equals an empty array and differs from any sequence with an element.
        Assert.True(EmptySet(Of Integer).Instance.SetEquals(New Integer() {}))
        Assert.False(EmptySet(Of Integer).Instance.SetEquals({1}))
        Assert.False(EmptyEnumerator(Of Integer).Instance.MoveNext())
    End Sub

    <Fact>
    Public Sub FileAndDirectoryExtensions()
        ' A GUID in "N" format gives each run its own directory name with no hyphens.
        Dim root As New DirectoryInfo(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")))
        Dim source As DirectoryInfo = root.CreateSubdirectory("src")
        source.CreateSubdirectory("sub")
        File.WriteAllText(Path.Combine(source.FullName, "a.txt"), "a")
        File.WriteAllText(Path.Combine(source.FullName, "sub", "b.txt"), "b")
        ' Setup stays outside the Try, and the Finally removes the whole temporary tree even when
        ' an assertion fails.
        Try
            ' The copy reaches the nested folder, so "sub/b.txt" arrives under "dst/sub".
            source.CopyContentTo(Path.Combine(root.FullName, "dst"), True)
            Assert.Equal("b", File.ReadAllText(Path.Combine(root.FullName, "dst", "sub", "b.txt")))
            ' Returns the FileInfo of the new file in the target directory, here "dst/sub/a.txt".
            Dim copy As FileInfo = New FileInfo(Path.Combine(source.FullName, "a.txt")).CopyToDirectory(New DirectoryInfo(Path.Combine(root.FullName, "dst", "sub")))
            Assert.True(copy.Exists)
            ' "a.txt" now already exists in that directory, so copying it there again with the
            ' string overload raises IOException.
            Assert.Throws(Of IOException)(Function() New FileInfo(Path.Combine(source.FullName, "a.txt")).CopyToDirectory(copy.DirectoryName))
            ' Call is needed because a Visual Basic statement cannot start with New. Only the
            ' children are removed, because "dst" itself is still listed afterwards.
            Call New DirectoryInfo(Path.Combine(root.FullName, "dst")).DeleteContent(True)
            Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(root.FullName, "dst")))
            ' Neither "x" nor "x/y" exists, so the lookup walks up to the nearest existing
            ' ancestor, which is root.
            Assert.Equal(root.FullName, New DirectoryInfo(Path.Combine(root.FullName, "x", "y")).GetExistingDir().FullName)
        Finally
            root.Delete(True)
        End Try
    End Sub
End Class
