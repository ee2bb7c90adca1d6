Imports System.IO
Imports System.Security.Cryptography

Namespace IO
	Public NotInheritable Class FileUtils
		Private Sub New()
		End Sub

		''' <summary>
		''' Determines whether the two files have the same content.
		''' </summary>
		''' <returns><code>True</code> if the contents of both files are equal; otherwise <code>False</code>.</returns>
		Public Shared Function ContentEquals(file1 As String, file2 As String) As Boolean
			' FileInfo throws for a path that is Nothing or invalid.
			Return ContentEquals(New FileInfo(file1), New FileInfo(file2))
		End Function

		''' <summary>
		''' Determines whether the two files have the same content.
		''' </summary>
		''' <returns><code>True</code> if the contents of both files are equal; otherwise <code>False</code>.</returns>
		Public Shared Function ContentEquals(file1 As FileInfo, file2 As FileInfo) As Boolean
			If file1 Is Nothing Then Throw New ArgumentNullException(NameOf(file1))
			If file2 Is Nothing Then Throw New ArgumentNullException(NameOf(file2))

			If Not file1.Exists Then Throw New FileNotFoundException("Cannot compare content, file does not exist.", file1.FullName)
			If Not file2.Exists Then Throw New FileNotFoundException("Cannot compare content, file does not exist.", file2.FullName)
			' Files of different length cannot match, so the check returns early without reading
			' either file.
			If file1.Length <> file2.Length Then Return False

			' Contents count as equal when their MD5 digests match. Each file is read in full
			' once.
			Using hasher As MD5 = MD5.Create()

				'Compute hash of file 1.
				Dim hash1 As Byte()
				Using content As Stream = file1.OpenRead()
					' ComputeHash reinitializes the hasher after each call, so the same instance
					' serves for the second file.
					hash1 = hasher.ComputeHash(content)
				End Using

				'Compute hash of file 2.
				Dim hash2 As Byte()
				Using content As Stream = file2.OpenRead()
					hash2 = hasher.ComputeHash(content)
				End Using

				'Compare and return.
				Return hash1.SequenceEqual(hash2)
			End Using
		End Function
	End Class
End Namespace
