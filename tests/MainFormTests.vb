Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports YanLib.Core

''' <summary>
''' Tests the main form: its title while the version check runs, the drive list, the update link,
''' help, device messages and Escape.
''' </summary>
Public Class MainFormTests

    <Fact>
    Public Sub StartShowsTheComputerFirstAndDropsTheSuffixWhenTheServerIsUnreachable()
        ' Points the version check at port 1 on the loopback address, where the test expects no
        ' answer, so the check fails.
        Environment.SetEnvironmentVariable("USBVIRUSKILLER_APPINFO_LINK", "http://127.0.0.1:1/appsinfo.json")
        Dim main As New FmUSBVirusKiller
        main.Show()
        Assert.Equal(String.Format("USB Virus Killer_v{0} (Checking Version..)", Generic.GetAppVersion), main.Text)

        ' The suffix is removed whether the check succeeds or fails, so its absence marks the end
        ' of the check.
        Ui.Pump(Function() Not main.Text.Contains("Checking"))
        Dim disk = Ui.Control(Of ComboBox)(main, "cbDisk")
        Assert.Equal("USB Virus Killer_v1.0.0.0", main.Text)
        ' When the form is idle, the first entry 本機 is selected, protection is on, Panel1 is
        ' enabled and the bar uses the Blocks style.
        Assert.Equal("本機", disk.Items(0))
        Assert.Equal(0, disk.SelectedIndex)
        Assert.True(Ui.Control(Of CheckBox)(main, "cbProtect").Checked)
        Assert.True(Ui.Control(Of Panel)(main, "Panel1").Enabled)
        Assert.Equal(ProgressBarStyle.Blocks, Ui.Control(Of ProgressBar)(main, "ProgressBar1").Style)
        Assert.False(Ui.Control(Of LinkLabel)(main, "llbGetLatest").Visible)
        main.Hide()
    End Sub

    <Fact>
    Public Sub NewerVersionOnTheServerShowsTheDownloadLink()
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:18731/")
        listener.Start()
        ' One reply per request, in this order: a newer version with url and updateInfo for the
        ' first form, then a version that cannot be read for the second form.
        Dim replies As New Queue(Of String)({"{""USBVirusKiller"": {""version"": ""9.9.9.9"", ""url"": ""http://127.0.0.1/USBVirusKiller.zip"", ""updateInfo"": ""Fix A; Fix B;""}}", "{""USBVirusKiller"": {""version"": ""next""}}"})
        Dim answer As AsyncCallback = Nothing
        answer = Sub(result)
                     Dim context = listener.EndGetContext(result)
                     Dim body = Encoding.UTF8.GetBytes(replies.Dequeue)
                     context.Response.OutputStream.Write(body, 0, body.Length)
                     context.Response.Close()
                     ' Waits for another request only while replies remain, so at most two
                     ' requests are answered.
                     If replies.Count > 0 Then listener.BeginGetContext(answer, Nothing)
                 End Sub
        listener.BeginGetContext(answer, Nothing)

        Dim main = Ui.ShowMain("http://127.0.0.1:18731/applications/appsinfo.json")
        Dim link = Ui.Control(Of LinkLabel)(main, "llbGetLatest")
        Ui.Pump(Function() link.Visible)

        Assert.True(link.Visible)
        Assert.Equal("最新版本 9.9.9.9 點我下載！", link.Text)
        Assert.Equal("http://127.0.0.1/USBVirusKiller.zip", link.Links(0).LinkData)
        Assert.True(main.ClientSize.Height > 78)
        Assert.Equal("USB Virus Killer_v1.0.0.0", main.Text)
        Assert.Equal("Fix A; Fix B;", main.GetSetAppUpdateInfo)
        main.Hide()

        ' A reply without a readable version shows no link and still drops the suffix.
        Dim unreadable = Ui.ShowMain("http://127.0.0.1:18731/applications/appsinfo.json")
        listener.Stop()
        Assert.False(Ui.Control(Of LinkLabel)(unreadable, "llbGetLatest").Visible)
        Assert.Equal("USB Virus Killer_v1.0.0.0", unreadable.Text)
        unreadable.Hide()
    End Sub

    <Fact>
    Public Sub DownloadLinkListsTheUpdateItems()
        Dim main As New FmUSBVirusKiller
        Dim texts As New List(Of String)
        ' Each update item ends with a semicolon. As the expected texts show, two items are listed
        ' numbered on their own lines, while a single item stands inline without a number.
        main.GetSetAppUpdateInfo = "Fix A; Fix B;"
        ' The box is answered No, and its text is kept for the checks below.
        Ui.Answer(Ui.Box(DialogResult.No, texts))
        Ui.Run(main, "llbGetLatest_LinkClicked", main, Nothing)
        main.GetSetAppUpdateInfo = "Fix A;"
        Ui.Answer(Ui.Box(DialogResult.No, texts))
        Ui.Run(main, "llbGetLatest_LinkClicked", main, Nothing)

        Assert.Equal("最新版本更新項目包括：" & vbCrLf & "1. Fix A" & vbCrLf & "2. Fix B" & vbCrLf & vbCrLf & "是否要下載最新版本？", texts(0))
        Assert.Equal("最新版本更新項目包括：Fix A" & vbCrLf & vbCrLf & "是否要下載最新版本？", texts(1))
    End Sub

    <Fact>
    Public Sub HelpButtonOpensTheInfoDialog()
        Dim main As New FmUSBVirusKiller
        Dim e As New CancelEventArgs
        Dim shown As New List(Of String)
        Ui.Answer(Sub(info)
                      shown.Add(info.Text)
                      shown.AddRange(info.Controls.OfType(Of Label).Select(Function(l) l.Text))
                      info.Close()
                  End Sub)
        Ui.Run(main, "OnHelpButtonClicked", e)

        ' Setting Cancel keeps Windows Forms from entering its help mode; the handler shows the
        ' info dialog instead, whose title and labels are collected here.
        Assert.True(e.Cancel)
        Assert.Equal({"USBVirusKiller Info", "USBVirusKiller", "1.0.0.0"}, shown)
    End Sub

    <Fact>
    Public Sub DeviceChangeRefreshesTheDriveList()
        Dim main As New FmUSBVirusKiller
        Dim disk = Ui.Control(Of ComboBox)(main, "cbDisk")
        ' With message 537, the wParam values &H8000 and &H8004 make 本機 the first entry again,
        ' while &H7 leaves the stale entry in place.
        For Each wParam As Integer In {&H8000, &H8004, &H7}
            disk.Items.Clear()
            disk.Items.Add("OLD (Z:)")
            Ui.Run(main, "WndProc", Message.Create(IntPtr.Zero, 537, New IntPtr(wParam), IntPtr.Zero))
            Assert.Equal(If(wParam = &H7, "OLD (Z:)", "本機"), disk.Items(0))
        Next
    End Sub

    <Fact>
    Public Sub EscapeEndsTheProgramWhileTheVersionCheckStillRuns()
        ' A server that takes the request and never answers keeps the check thread waiting.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        ' The program runs as its own process under mono, so Escape ending it cannot end the
        ' tests; port 0 gave the listener a free port, which is passed to the program through the
        ' environment.
        Dim start As New ProcessStartInfo("mono", GetType(FmUSBVirusKiller).Assembly.Location) With {.UseShellExecute = False}
        start.EnvironmentVariables("USBVIRUSKILLER_APPINFO_LINK") = String.Format("http://127.0.0.1:{0}/appsinfo.json", CType(silent.LocalEndpoint, IPEndPoint).Port)
        Dim program = Process.Start(start)
        ' xdotool waits for a window whose title holds "Checking Version", then sends Escape to
        ' it, so the key arrives while the check is still waiting.
        Dim window = Process.Start(New ProcessStartInfo("xdotool", "search --sync --name ""Checking Version"" key --window %1 Escape") With {.UseShellExecute = False})

        ' The program gets its 15 seconds only after xdotool exits within 30; anything still
        ' running afterwards is killed so no process outlives the test.
        Dim ended = window.WaitForExit(30000) AndAlso program.WaitForExit(15000)
        silent.Stop()
        For Each started In {window, program}
            If Not started.HasExited Then started.Kill()
        Next
        Assert.True(ended)
    End Sub

End Class
