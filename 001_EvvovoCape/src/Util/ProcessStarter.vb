Imports System
Imports System.Diagnostics
Imports System.IO
Imports System.Globalization
Imports System.Security

Namespace Util

    ''' <summary>
    ''' Provides access to local and remote processes and enables you to start and stop local system processes.
    ''' </summary>
    Public Class ProcessStarter
        Implements IDisposable

        ''' <summary>
        ''' Component that provides access to a system process. 
        ''' </summary>
        Private WithEvents _process As New Process()

        ''' <summary>
        ''' For storing the standard output.
        ''' </summary>
        Private _outputWriter As New StringWriter(CultureInfo.CurrentCulture)

        ''' <summary>
        ''' For storing the error output.
        ''' </summary>
        Private _errorWriter As New StringWriter(CultureInfo.CurrentCulture)

        ''' <summary>
        ''' Gets the <see cref="Process"/> component of the <see cref="ProcessStarter"/>.
        ''' </summary>
        ''' <value>
        ''' The <see cref="Process"/> component.
        ''' </value>
        Public ReadOnly Property Process As Process
            Get
                Return _process
            End Get
        End Property

        ''' <summary>
        ''' Gets the standard output.
        ''' </summary>
        ''' <returns>Standard output.</returns>
        Public Function GetStandardOutput() As String
            Return _outputWriter.ToString()
        End Function

        ''' <summary>
        ''' Gets the standard error output.
        ''' </summary>
        ''' <returns>Standard error output.</returns>
        Public Function GetStandardError() As String
            Return _errorWriter.ToString()
        End Function

        ''' <summary>
        ''' Gets the value that a process specifies when it terminates. 
        ''' </summary>
        ''' <value>
        ''' The code that a associated process specified when it terminated.
        ''' </value>
        Public ReadOnly Property ExitCode As Int32
            Get
                ' Reading ExitCode throws InvalidOperationException until the process has exited.
                ' It also fails after Dispose.
                Return _process.ExitCode
            End Get
        End Property

        Public Sub New(ByVal executable As String)
            Me.New(executable, Nothing)
        End Sub

        Public Sub New(ByVal executable As String, ByVal arguments As String)
            ' An empty executable also throws ArgumentNullException, not ArgumentException.
            If String.IsNullOrEmpty(executable) Then Throw New ArgumentNullException("executable")

            ' Redirecting the standard streams requires UseShellExecute to be False.
            _process.StartInfo.UseShellExecute = False
            _process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            _process.StartInfo.CreateNoWindow = True
            _process.StartInfo.FileName = executable
            ' Both redirected streams are read asynchronously from Start. If they were left
            ' unread, the child process could block once a pipe buffer fills.
            _process.StartInfo.RedirectStandardError = True
            _process.StartInfo.RedirectStandardOutput = True

            If (Not arguments Is Nothing) Then
                _process.StartInfo.Arguments = arguments
            End If
        End Sub

        ''' <summary>
        ''' Call this before Start. The credentials only take effect for the next process start.
        ''' </summary>
        Public Sub SetUser(ByVal userName As String, ByVal password As SecureString, ByVal runAs As Boolean, ByVal loadUserProfile As Boolean)
            With _process.StartInfo
                .UserName = userName
                .Password = password
                .LoadUserProfile = loadUserProfile

                If (runAs) Then
                    .Verb = "runas"
                End If
            End With
        End Sub

        Public Function Start() As Boolean
            If (_process.Start()) Then
                ' Asynchronous reading can begin only after a successful Start. It must begin
                ' before WaitForExit so that both pipes are drained while the child runs.
                _process.BeginOutputReadLine()
                _process.BeginErrorReadLine()
                Return True
            Else
                ' Process.Start returns False when no new process resource was started. In that
                ' case no reading is begun.
                Return False
            End If
        End Function

        ''' <summary>
        ''' The parameterless WaitForExit also waits until the asynchronous output and error readers
        ''' reach end of stream. Read the output only after this returns.
        ''' </summary>
        Public Sub WaitForExit()
            _process.WaitForExit()
            ' The readers are at the end of both streams only now: the exit handler ends them here,
            ' and Reuse can then start the process again. Raised as an event on exit, it could run
            ' before the output was read.
            _process_Exited(_process, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Allows re-using the <see cref="ProcessStarter"/> for another call with different <paramref name="arguments"></paramref>.
        ''' </summary>
        ''' <param name="arguments"></param>
        ''' <remarks>
        ''' Call this function after <see cref="WaitForExit"></see> was called.
        ''' </remarks>
        Public Sub Reuse(ByVal arguments As String)
            ' A Nothing value is accepted here. The constructor only skips assigning Arguments
            ' when they are Nothing.
            _process.StartInfo.Arguments = arguments

            ' Text captured so far is discarded. Fetch GetStandardOutput and GetStandardError
            ' before calling this.
            _outputWriter.Dispose()
            _errorWriter.Dispose()
            _outputWriter = New StringWriter(CultureInfo.CurrentCulture)
            _errorWriter = New StringWriter(CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' This handler runs on a thread-pool thread. Each line is written with a line separator.
        ''' The final call carries Nothing, which writes nothing.
        ''' </summary>
        Private Sub _process_ErrorDataReceived(ByVal sender As Object, ByVal e As DataReceivedEventArgs) Handles _process.ErrorDataReceived
            If e.Data IsNot Nothing Then _errorWriter.WriteLine(e.Data)
        End Sub

        Private Sub _process_OutputDataReceived(ByVal sender As Object, ByVal e As DataReceivedEventArgs) Handles _process.OutputDataReceived
            If e.Data IsNot Nothing Then _outputWriter.WriteLine(e.Data)
        End Sub

        Private Sub _process_Exited(ByVal sender As Object, ByVal e As EventArgs) Handles _process.Exited
            ' ToString on a closed StringWriter still returns the captured text.
            _outputWriter.Close()
            _errorWriter.Close()

            Me._process.CancelOutputRead()
            Me._process.CancelErrorRead()
        End Sub

#Region "IDisposable Support"

        Private _disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Repeated calls do nothing after the first.
            If Not Me._disposedValue Then
                If disposing Then
                    ' The process is disposed before the writers. Process members such as ExitCode
                    ' are unusable after this.
                    _process.Dispose()
                    _outputWriter.Dispose()
                    _errorWriter.Dispose()
                End If

                Me._disposedValue = True
            End If
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
