Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Serialization
Imports Evvovo.Cape.Extensibility
Imports Evvovo.Cape.Util

''' <summary>
''' Joining the "Runtime" collection makes RuntimeFixture run before these tests.
''' </summary>
<Collection("Runtime")>
Public Class UtilTest

    <Fact>
    Public Sub CsvWriterQuotesValues()
        Dim stream As New MemoryStream()
        ' Strings are quoted, with embedded quotes doubled, while WriteValue leaves the number
        ' bare. Fields are separated by ";".
        Using writer As New Evvovo.Cape.IO.CsvWriter(stream)
            writer.Write("x")
            writer.Write("a""b")
            writer.WriteValue(5)
            writer.WriteLine()
        End Using
        ' TrimStart removes a UTF-8 byte order mark if the writer emitted one.
        Dim text As String = System.Text.Encoding.UTF8.GetString(stream.ToArray()).TrimStart(ChrW(&HFEFF))
        Assert.Equal("""x"";""a""""b"";5" & Environment.NewLine, text)
    End Sub

    <Fact>
    Public Sub PathsFilesMathAndStrings()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim file1 As String = Path.Combine(dir, "a.txt")
            File.WriteAllText(file1, "same")
            ' Because file1 exists, the returned path must differ from it.
            Dim file2 As String = Evvovo.Cape.IO.PathUtils.GetNonExistingFile(file1)
            Assert.NotEqual(file1, file2)
            File.WriteAllText(file2, "same")
            ' ContentEquals compares the files' contents rather than their names.
            Assert.True(Evvovo.Cape.IO.FileUtils.ContentEquals(file1, file2))
            File.WriteAllText(file2, "other")
            Assert.False(Evvovo.Cape.IO.FileUtils.ContentEquals(file1, file2))
            ' "/" is dropped from the file name, not replaced.
            Assert.Equal("ab", Evvovo.Cape.IO.PathUtils.SanitizeFileName("a/b"))
            Assert.Equal("sub" & Path.DirectorySeparatorChar & "x.txt", Evvovo.Cape.IO.PathUtils.MakeRelativeToDirectory(dir, Path.Combine(dir, "sub", "x.txt")))
        Finally
            Directory.Delete(dir, True)
        End Try

        Assert.Equal(180.0, MathUtils.RadianToDegree(Math.PI), 9)
        ' A difference of 0.0005 is within the 0.001 tolerance, while 0.01 is not.
        Assert.True(MathUtils.NumberEquals(1.0, 1.0005, 0.001))
        Assert.False(MathUtils.NumberEquals(1.0, 1.01, 0.001))
        ' Under EAN-13 weighting (1,3,1,3,… from the left) the digits sum to 89, and (10 − 9) mod
        ' 10 gives check digit 1.
        Assert.Equal(1, StringUtils.CalculateChecksumEan13("400638133393"))
        Assert.Equal("ac", StringUtils.Remove("a-b-c", "-"c, "b"c))
        Assert.Equal("xBx", StringUtils.Replace("aBa", "A", "x", StringComparison.OrdinalIgnoreCase))
    End Sub

    Public Class Holder
        Public Property Chars As New CharCollection()
        Public Property Numbers As New CommaSeparatedCollection(Of Integer)()
        ''' <summary>
        ''' After the round trip this collection holds only 2 of the 3 paths, with "/c" first.
        ''' </summary>
        Public Property Paths As New PathCollection(2)
        Public Property Xml As New XmlString()
    End Class

    <Fact>
    Public Sub CollectionsAndXmlStringsSerialize()
        Dim holder As New Holder()
        holder.Chars.AddRange("ab")
        holder.Numbers.AddRange({1, 2, 3})
        holder.Paths.Add("/a")
        holder.Paths.Add("/b")
        holder.Paths.Add("/c")
        ' XmlString stores the TypeDef as XML text. It is later deserialized and resolved back to
        ' the same Type.
        holder.Xml.Serialize(New TypeDef(GetType(UtilTest)))
        Dim serializer As New XmlSerializer(GetType(Holder))
        Dim writer As New StringWriter()
        serializer.Serialize(writer, holder)
        Assert.Contains("<Numbers>1,2,3</Numbers>", writer.ToString())

        Dim read As Holder = CType(serializer.Deserialize(New StringReader(writer.ToString())), Holder)
        Assert.Equal({"a"c, "b"c}, read.Chars)
        Assert.Equal({1, 2, 3}, read.Numbers)
        Assert.Equal(2, read.Paths.Entries.Count)
        Assert.Equal("/c", read.Paths.Entries(0))
        Dim typeDef As TypeDef = CType(read.Xml.Deserialize(GetType(TypeDef)), TypeDef)
        Assert.Same(GetType(UtilTest), typeDef.GetReflectedType(Nothing))
        Dim list As New XmlString()
        list.Serialize(New List(Of String) From {"a"})
        Assert.Equal({"a"}, CType(list.Deserialize(GetType(List(Of String))), List(Of String)))

        ' "*" matches any run of characters and "?" exactly one, so the four-letter "abbc" cannot
        ' match "a?c".
        Dim patterns As New WildcardStringCollection() From {"*.bxf", "a?c"}
        Assert.True(patterns.ContainsLike("x.bxf"))
        Assert.False(patterns.ContainsLike("abbc"))
    End Sub

    <Fact>
    Public Sub DebugDataGoesToTheCapeTempFolder()
        DebugUtils.WriteData("debug-test", "dump", New TypeDef(GetType(UtilTest)))
        Dim file As String = Path.Combine(CapeEnvironment.GetTempPath(), "debug-test", "dump.xml")
        Assert.Contains(GetType(UtilTest).FullName, System.IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub ProcessOutputIsCaptured()
        ' /bin/sh must exist for this test. Standard output and standard error are captured
        ' separately, and the exit code is 3.
        Using starter As New ProcessStarter("/bin/sh", "-c ""echo out; echo more; echo err 1>&2; exit 3""")
            Assert.True(starter.Start())
            starter.WaitForExit()
            Assert.Equal("out" & Environment.NewLine & "more", starter.GetStandardOutput().Trim())
            Assert.Equal("err", starter.GetStandardError().Trim())
            Assert.Equal(3, starter.ExitCode)

            ' Reuse replaces the arguments, so the same starter can run again.
            starter.Reuse("-c ""echo again""")
            Assert.True(starter.Start())
            starter.WaitForExit()
            Assert.Equal("again", starter.GetStandardOutput().Trim())
        End Using
    End Sub

    <Fact>
    Public Sub EmailGoesToTheConfiguredHost()
        ' The listener is started on port 25 on loopback before the email is sent, and ServeSmtp
        ' runs on another task so that SendEmail can connect to it.
        Dim listener As New TcpListener(IPAddress.Loopback, 25)
        listener.Start()
        Try
            Dim received = Task.Run(Function() ServeSmtp(listener))
            EmailUtils.SendEmail("to@example.org", "Subject", "Body text", False)
            ' Result blocks until the server returns after QUIT or after the client closes the
            ' connection.
            Dim text As String = received.Result
            Assert.Contains("MAIL FROM:<noreply@localhost>", text)
            Assert.Contains("RCPT TO:<to@example.org>", text)
            Assert.Contains("Body text", text)
        Finally
            listener.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' A minimal SMTP server: it greets with 220, answers 250 to every command, answers 354 to
    ''' DATA, and answers 221 to QUIT. It returns every line it received, including the message
    ''' body.
    ''' </summary>
    Private Shared Function ServeSmtp(listener As TcpListener) As String
        Dim log As New Text.StringBuilder()
        Using client = listener.AcceptTcpClient(), stream = client.GetStream(),
              reader As New StreamReader(stream), writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
            writer.WriteLine("220 localhost")
            Dim inData As Boolean = False
            Do
                Dim line As String = reader.ReadLine()
                ' ReadLine returns Nothing once the client closes the connection, which ends the
                ' loop.
                If line Is Nothing Then Exit Do
                log.AppendLine(line)
                If inData Then
                    ' In the data phase, body lines are only logged, and only a lone "." ends it.
                    If line = "." Then
                        inData = False
                        writer.WriteLine("250 OK")
                    End If
                ElseIf line.StartsWith("DATA") Then
                    inData = True
                    writer.WriteLine("354 go on")
                ElseIf line.StartsWith("QUIT") Then
                    writer.WriteLine("221 bye")
                    Exit Do
                Else
                    writer.WriteLine("250 OK")
                End If
            Loop
        End Using
        Return log.ToString()
    End Function
End Class
