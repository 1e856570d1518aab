Imports System.IO
Imports System.Threading

''' <summary>
''' Tests the log form on its own: rows added through SetLogStatus, its Copy and Export menu items,
''' and the prompt it raises on closing.
''' </summary>
Public Class LogTests

    ''' <summary>
    ''' Each SetLogStatus assignment appends one row, so a new log starts with these two rows at
    ''' indexes 0 and 1.
    ''' </summary>
    Private Shared Function NewLog() As FmLogRecoder
        Dim log As New FmLogRecoder
        log.SetLogStatus = "Find folder [WindowsServices] at %AppData%\."
        log.SetLogStatus = "Killed Computer virus successfully."
        Return log
    End Function

    ''' <summary>
    ''' Returns a step that clicks drop-down item index of the first menu; in these tests 0 is Copy
    ''' and 1 is Export, and the form handed to the step is ignored.
    ''' </summary>
    Private Shared Function Menu(ByVal log As Form, ByVal index As Integer) As Action(Of Form)
        Return Sub(shown) CType(log.Controls.OfType(Of MenuStrip).Single.Items(0), ToolStripMenuItem).DropDownItems(index).PerformClick()
    End Function

    <Fact>
    Public Sub RowsArriveFromAnyThreadWithTheirTime()
        Dim log = NewLog()
        log.Show()
        Dim worker As New Thread(Sub() log.SetLogStatus = "Deleted helper.vbs startup item.")
        worker.Start()
        ' The worker's row may only land once this thread's messages are pumped, so pumping goes
        ' on until a third row shows, for up to 20 seconds.
        Ui.Pump(Function() Ui.Rows(log).Length = 3)
        Dim item = log.Controls.OfType(Of ListView).Single.Items(2)
        log.Hide()

        Assert.Equal("USBVirusKiller Log Recoder", log.Text)
        Assert.Equal("功能", log.Controls.OfType(Of MenuStrip).Single.Items(0).Text)
        Assert.Equal("Deleted helper.vbs startup item.", item.SubItems(1).Text)
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d$", item.Text)
    End Sub

    <Fact>
    Public Sub CopyPutsTheRowsOnTheClipboard()
        Dim log = NewLog()
        Dim texts As New List(Of String)
        ' The log itself is the first modal form, so Copy is clicked; the confirmation box gets
        ' OK; then the log, found again, is closed with no prompt because it was copied.
        Ui.Answer(Menu(log, 0), Ui.Box(DialogResult.OK, texts), Sub(shown) shown.Close())
        log.ShowDialog()

        Dim lines = Clipboard.GetText.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("複製至剪貼簿成功！", texts.Single)
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d - Find folder \[WindowsServices\] at %AppData%\\\.$", lines(0))
        Assert.EndsWith(" - Killed Computer virus successfully.", lines(1))
    End Sub

    <Fact>
    Public Sub ExportWritesTheRowsIntoTheChosenFolder()
        Dim log = NewLog()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Path.GetRandomFileName)).FullName
        Ui.Answer(Menu(log, 1),
                  Sub(dialog)
                      Dim tree = dialog.Controls.OfType(Of TreeView).Single
                      ' Ui.Field reads a non-public parentDialog field of the dialog's TreeView,
                      ' so this step depends on how the Windows Forms library in use builds the
                      ' folder dialog.
                      CType(Ui.Field(tree, "parentDialog"), FolderBrowserDialog).SelectedPath = folder
                      dialog.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                  End Sub,
                  Ui.Box(DialogResult.No),
                  Sub(shown) shown.Close())
        log.ShowDialog()

        Dim written = Directory.GetFiles(folder).Single
        Assert.Matches("USBVirusKiller_\d{14}\.txt$", written)
        Assert.EndsWith(" - Killed Computer virus successfully." & vbCrLf, File.ReadAllText(written))
    End Sub

    <Fact>
    Public Sub ClosingBeforeACopyAsksAndNoKeepsTheLog()
        Dim log = NewLog()
        Dim texts As New List(Of String)
        Dim stayed As Boolean
        ' Closing before a copy or export raises a box; No keeps the log open, so the next modal
        ' form found is the log itself, and its second close is answered Yes.
        Ui.Answer(Sub(shown) shown.Close(),
                  Ui.Box(DialogResult.No, texts),
                  Sub(shown)
                      stayed = shown Is log
                      shown.Close()
                  End Sub,
                  Ui.Box(DialogResult.Yes))
        log.ShowDialog()

        Assert.True(stayed)
        Assert.StartsWith("尚未複製或儲存紀錄", texts.Single)
    End Sub

End Class
