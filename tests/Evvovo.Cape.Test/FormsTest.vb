Imports System.IO
Imports System.Threading
Imports Evvovo.Cape.Forms.Controls
Imports Evvovo.Cape.Forms.Interop
Imports Evvovo.Cape.Forms.Util

Public Class FormsTest

    <Fact>
    Public Sub StatusFormTakesStatusFromAnotherThread()
        Dim shown As New ManualResetEventSlim()
        Dim form As SimpleStatusForm = Nothing
        ' The form runs its own message loop through Application.Run on a separate thread, so the
        ' test thread stays free to call into it.
        Dim ui As New Thread(Sub()
                                 form = New SimpleStatusForm("Importing", "start", 0, 10)
                                 AddHandler form.Shown, Sub() shown.Set()
                                 Application.Run(form)
                             End Sub)
        ' Windows Forms needs a single-threaded apartment, and it must be set before Start.
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ' Waiting for Shown ensures the window exists before the cross-thread calls. The timeout
        ' fails the test instead of hanging it.
        Assert.True(shown.Wait(10000))
        ' Called from the test thread. The assertions right after it see the new values, so the
        ' update is done before the call returns.
        form.SetStatus(5, "half")
        Assert.Equal("half", form.StatusText)
        Assert.Equal(5, form.ProgressValue)
        ' The overload without a number hides the progress bar.
        form.SetStatus("no bar")
        Assert.False(form.ShowProgress)
        ' Closing the form ends Application.Run, which lets the UI thread finish so Join can
        ' succeed.
        form.Close()
        Assert.True(ui.Join(10000))
    End Sub

    <Fact>
    Public Sub BrowseBoxRichTextAndWindowsOfThisProcess()
        Using box As New DirectoryBrowseBox()
            box.SelectedPath = Path.GetTempPath()
            Assert.True(box.IsValid)
            box.SelectedPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
            ' A fresh GUID path does not exist, so Check gives NotFound. An empty path gives
            ' InvalidPath instead.
            Assert.Equal(CheckResult.NotFound, box.Check())
            box.SelectedPath = ""
            Assert.Equal(CheckResult.InvalidPath, box.Check())
        End Using

        Using rich As New RichTextBox()
            rich.AppendText("plain ")
            RichTextBoxUtils.AppendText(rich, "red", Color.Red)
            ' "plain " is 6 characters long, so selecting from 6 for 3 covers exactly the red
            ' text.
            rich.Select(6, 3)
            Assert.Equal(Color.Red.ToArgb(), rich.SelectionColor.ToArgb())
            Assert.Equal("plain red", rich.Text)
        End Using

        Using owner As New Form() With {.StartPosition = FormStartPosition.Manual, .Location = New Point(100, 50), .Size = New Size(400, 300)},
              child As New Form() With {.Size = New Size(200, 100)}
            ' The owner is shown first, so its window handle exists for the handle-based calls.
            owner.Show()
            Assert.Equal(New Size(400, 300), WindowUtils.GetSize(owner.Handle))
            Assert.Equal(New Point(100, 50), WindowUtils.GetLocation(owner.Handle))
            WindowUtils.SetParent(owner, child)
            ' The child is centred on the owner: x = 100 + (400 - 200) / 2 = 200, and y = 50 +
            ' (300 - 100) / 2 = 150.
            Assert.Equal(New Point(200, 150), child.Location)
            WindowUtils.SetOwner(owner, child)
            Assert.Same(owner, child.Owner)
        End Using
    End Sub
End Class
