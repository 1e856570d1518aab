' Removes known infection traces from the user profile, from System32 and, when one is chosen,
' from a removable drive, and checks a remote JSON feed for a newer release. On load the form
' fills the drive list and starts threadCheckAppVersion. If that thread finds a newer version, it
' raises an event whose handler shows a download link. Pressing start runs KillVirus on
' threadKillVirus, passing the chosen drive entry and the protect flag. Each step is written to
' the current fmLogRecoder through LogRecoder, and success raises an event that shows the log and
' restores the panel. FormController, KillVirusSuccessfully and NoticeLatestVersionInfo re-invoke
' themselves on the UI thread, so worker threads can call them, and device messages in WndProc
' rebuild the drive list.
Imports System.IO
Imports YanLib.Core
Imports System.Threading
Imports System.Net
Imports System.ComponentModel
Imports YanLib.AppInfo

Public Class FmUSBVirusKiller

    '--傳登函式宣告
    ''' <summary>
    ''' 使Form控制項允許跨執行緒控制委派
    ''' </summary>
    ''' <param name="PanelControl">需要變更的Panel1.Enabled屬性值</param>
    ''' <param name="ProgressBarControl">需要變更的ProgressBar1.Style屬性值</param>
    ''' <remarks></remarks>
    Private Delegate Sub FormControllerCallback(ByVal PanelControl As Boolean, ByVal ProgressBarControl As Boolean)
    ''' <summary>
    ''' 顯示病毒移除成功資訊委派
    ''' </summary>
    ''' <remarks></remarks>
    Private Delegate Sub KillVirusSuccessfullyCallback()
    ''' <summary>
    ''' 顯示最新版本資訊的委派
    ''' </summary>
    ''' <param name="LatestVersion">最新版本之版號</param>
    ''' <param name="Url">最新版本更新網址</param>
    ''' <param name="UpdateInfo">更新內容</param>
    ''' <remarks></remarks>
    Private Delegate Sub NoticeLatestVersionInfoCallback(ByVal LatestVersion As String, ByVal Url As String, ByVal UpdateInfo As String)

    '--傳登函式宣告
    ''' <summary>
    ''' 病毒移除完成時引發事件
    ''' </summary>
    ''' <remarks></remarks>
    Private Event eventKillVirusSuccessfully()
    ''' <summary>
    ''' 顯示最新版本資訊的事件
    ''' </summary>
    ''' <param name="LatestVersion">最新版版號</param>
    ''' <param name="Url">最新版更新網址</param>
    ''' <param name="UpdateInfo">更新內容</param>
    ''' <remarks></remarks>
    Private Event eventNoticeLatestVersionInfo(ByVal LatestVersion As String, ByVal Url As String, ByVal UpdateInfo As String)

    ''' <summary>
    ''' 更新資訊網址
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly appInfoLink As String = If(Environment.GetEnvironmentVariable("USBVIRUSKILLER_APPINFO_LINK"), "https://apps.example/applications/appsinfo.json")
    ''' <summary>
    ''' 執行緒－＞病毒移除
    ''' </summary>
    ''' <remarks></remarks>
    Dim threadKillVirus As Thread
    ''' <summary>
    ''' 執行緒－＞檢查更新
    ''' </summary>
    ''' <remarks></remarks>
    Dim threadCheckAppVersion As Thread
    ''' <summary>
    ''' Log sink for LogRecoder; btnStart_Click replaces it before each run, so the dialog shown at
    ''' the end holds only the entries written since that start.
    ''' </summary>
    Dim fmLogRecoder As New FmLogRecoder
    ''' <summary>
    ''' Backing store for GetSetAppUpdateInfo; it stays empty unless the version check finds a newer
    ''' release and NoticeLatestVersionInfo stores the feed's semicolon-separated update text here.
    ''' </summary>
    Private AppUpdateInfo As String = String.Empty

    ''' <summary>
    ''' The two event handlers are attached before the version thread starts, because that thread
    ''' may raise eventNoticeLatestVersionInfo at any time after Start.
    ''' </summary>
    Private Sub FmUSBVirusKiller_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        AddHandler eventKillVirusSuccessfully, AddressOf KillVirusSuccessfully
        AddHandler eventNoticeLatestVersionInfo, AddressOf NoticeLatestVersionInfo

        FindRemovable()
        cbProtect.Checked = True
        ' Panel enabled and progress bar idle in Blocks style, the same state restored after each
        ' run.
        FormController(True, False)

        Me.HelpButton = True
        ' KeyPreview lets the form's KeyDown see Escape and Enter before the focused control does,
        ' so the shortcuts work from any control.
        Me.KeyPreview = True
        ' The title carries a "Checking Version.." suffix until CheckAppVersion's Finally block
        ' rewrites it, whether or not the check succeeds.
        FormSettings.SetAttributes(Me, ContentAlignment.MiddleCenter, FormBorderStyle.Fixed3D, My.Resources.Icon_USBVirusKiller, False, False, Nothing, String.Format("USB Virus Killer_v{0} ({1})", Generic.GetAppVersion, "Checking Version.."))
        llbGetLatest.Visible = False

        threadCheckAppVersion = New Thread(New ThreadStart(AddressOf CheckAppVersion))
        threadCheckAppVersion.Start()

    End Sub


    Private Sub FmUSBVirusKiller_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
        ' Cancelling the event keeps the form out of its default context-help mode, so the caption
        ' help button only opens the info dialog.
        e.Cancel = True

        With New FmAppInfo
            With .appInfo
                .appName = "USBVirusKiller"
                .appVersion = Generic.GetAppVersion
                .appImage = My.Resources.PNG_USBVirusKiller

                .formText = "USBVirusKiller Info"
                .appIcon = My.Resources.Icon_USBVirusKiller
            End With

            .ShowDialog()
            .Close()
        End With

    End Sub

    Private Sub FmUSBVirusKiller_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyData
            'ESC
            Case Keys.Escape
                Me.Close()
                Return
            'ENTER
            Case Keys.Enter
                ' Enter follows the same confirm-and-start path as clicking the button.
                btnStart.PerformClick()
                Return
            Case Else
                Return
        End Select
    End Sub

    Private Sub FmUSBVirusKiller_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Both worker threads are aborted on close; the null checks cover a form closed before
            ' either thread existed, and KillVirus's catch condition keeps an aborted run from
            ' showing an error box.
            If threadCheckAppVersion IsNot Nothing Then
                threadCheckAppVersion.Abort()
            End If
        Catch ex As ThreadAbortException
            ' do nothing
        End Try

        Try
            If threadKillVirus IsNot Nothing Then
                threadKillVirus.Abort()
            End If
        Catch ex As ThreadAbortException
            'do nothing
        End Try

    End Sub

    Private Sub FmUSBVirusKiller_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        '-檢查是否有 USBVirusKiller_log.vbs 程序
        Generic.KillAppProcess()
    End Sub

    ''' <summary>
    ''' Any cleanup still running is aborted before the confirmation box appears, so answering No
    ''' still leaves the earlier run stopped.
    ''' </summary>
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        '-程式進入點

        '-是否已有移除執行緒正在執行？
        If threadKillVirus IsNot Nothing Then
            Try
                threadKillVirus.Abort()
            Catch ex As ThreadAbortException
                ' do nothing
            End Try
        End If

        If MsgBox("處理完畢後將跳出通知訊息，在此之前請勿關閉本程式視窗。" & vbCrLf & vbCrLf & "按下是 (Yes) 繼續操作，按下否 (No) 中斷操作。", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.MsgBoxSetForeground, "USBVirusKiller") = MsgBoxResult.Yes Then

            fmLogRecoder = New FmLogRecoder
            ' Index 0 is always the local entry added by FindRemovable, so any other index logs a
            ' drive too, e.g. "Computer and MYUSB (E:)".
            LogRecoder(String.Format("Start to kill {0} virus.", If(cbDisk.SelectedIndex = 0, "Computer", "Computer and " + cbDisk.SelectedItem.ToString)))

            threadKillVirus = New Thread(AddressOf KillVirus)
            ' The thread receives one object array holding the drive entry's text and the protect
            ' checkbox state, which KillVirus unpacks by position.
            threadKillVirus.Start(New Object() {cbDisk.SelectedItem.ToString, cbProtect.Checked})

            ' While the worker runs, the panel is disabled and the bar is set to Marquee;
            ' KillVirusSuccessfully or KillVirus's error path switches them back.
            FormController(False, True)

        Else

            Exit Sub

        End If

    End Sub

    Private Sub llbGetLatest_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llbGetLatest.LinkClicked

        '-格式化更新內容
        Dim tmpUpdateInfo As String = vbCrLf
        ' The text is trimmed of spaces, then of semicolons, before splitting, so " a;b; " becomes
        ' "a;b" and splits into two items.
        Dim updateInfo() As String = GetSetAppUpdateInfo.Trim(" ").Trim(";").Split(";"c)

        ' A single item is shown bare and several are numbered, e.g. "a;b" gives "1. a" and "2. b"
        ' on their own lines; empty update text splits into one empty item and shows only line
        ' breaks.
        If updateInfo.Length <= 1 Then
            tmpUpdateInfo = updateInfo.First & vbCrLf
        Else
            Dim i As Integer
            For i = 0 To updateInfo.Length - 1
                tmpUpdateInfo += String.Format("{0}. {1}{2}", (i + 1).ToString, updateInfo(i).Trim(" "c), vbCrLf)
            Next
        End If
        tmpUpdateInfo += vbCrLf

        If MsgBox(String.Format("最新版本更新項目包括：{0}是否要下載最新版本？", tmpUpdateInfo), MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.MsgBoxSetForeground, "USBVirusKiller") = MsgBoxResult.Yes Then

            ' Links(0) holds the download address that NoticeLatestVersionInfo attached across the
            ' whole label text.
            llbGetLatest.Links(0).Visited = True
            Process.Start(llbGetLatest.Links(0).LinkData.ToString)

            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' The drive entry is reduced to a root path: "MYUSB (E:)" keeps the part after the last "(",
    ''' "E:)", drops the ")" and appends "\", giving "E:\". The local entry "本機" gives Nothing, so
    ''' only the profile and System32 steps run. params(1) is a boxed Boolean that is turned into
    ''' text and parsed back.
    ''' </summary>
    Private Sub KillVirus(ByVal params() As Object)
        '-清理病毒

        Dim selectedDisk As String = If(params(0).ToString.Equals("本機"), Nothing, params(0).ToString.Substring(params(0).ToString.LastIndexOf("(") + 1).TrimEnd(")"c) & "\")
        Dim IsProtectVirus As Boolean = Boolean.Parse(params(1))
        ' Set only when a WindowsServices folder on the selected drive is deleted; it gates moving
        ' the "_" folder's contents back to the root later.
        Dim FlagVirusFolderFound As Boolean = False

        Try
            '-刪除wscript.exe程序
            For Each pItem As Process In Process.GetProcessesByName("wscript")
                ' Every running process named wscript is ended before any file work, whatever
                ' script it is running.
                pItem.Kill()
            Next

            '-電腦為本機
            If My.Computer.FileSystem.DirectoryExists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\WindowsServices") Then
                ' This profile clean-up runs in both modes, local-only or with a drive.
                LogRecoder("Find folder [WindowsServices] at %AppData%\.")
                Dim dirWindowsServices As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\WindowsServices")
                '-脫掉唯讀，隱藏屬性
                dirWindowsServices.Attributes = FileAttributes.Normal
                LogRecoder("Cleared folder [WindowsServices] arrtibutes.")
                ' Attributes are cleared on the folder, every subfolder and every file before
                ' deleting, because read-only entries can make the recursive delete fail.
                Dim di() = dirWindowsServices.GetDirectories("*", SearchOption.AllDirectories)
                For Each d In di
                    d.Attributes = FileAttributes.Normal
                    LogRecoder(String.Format("Cleared folder [{0}] attributes.", d.FullName))
                Next
                Dim fi() = dirWindowsServices.GetFiles("*", SearchOption.AllDirectories)
                For Each v In fi
                    v.Attributes = FileAttributes.Normal
                    LogRecoder(String.Format("Cleared file [{0}] attributes.", v.FullName))
                Next

                '-刪除資料夾
                If My.Computer.FileSystem.DirectoryExists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\WindowsServices") Then
                    ' The existence check is repeated right before deleting, and DeleteAllContents
                    ' removes the whole tree.
                    My.Computer.FileSystem.DeleteDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\WindowsServices", FileIO.DeleteDirectoryOption.DeleteAllContents)
                    LogRecoder("Deleted folder [WindowsServices] at %AppData%\.")
                End If

                '-檢查Startup項目
                If My.Computer.FileSystem.FileExists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Microsoft\Windows\Start Menu\Programs\Startup\helper.lnk") Then
                    LogRecoder("Find helper.vbs startup item.")
                    ' Only the startup shortcut named helper.lnk is removed; nothing else in the
                    ' Startup folder is touched.
                    My.Computer.FileSystem.DeleteFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Microsoft\Windows\Start Menu\Programs\Startup\helper.lnk")
                    LogRecoder("Deleted helper.vbs startup item.")
                End If
            End If

            '-檢查%Windir%\System32\kavo*
            For Each kavofile As String In My.Computer.FileSystem.GetFiles("C:\Windows\System32")
                ' The match is a case-sensitive substring test on the full path, so any file in
                ' the fixed C: System32 folder whose path contains "kavo" is deleted.
                If kavofile.Contains("kavo") Then
                    LogRecoder(String.Format("Find kavo item ({0}) at [C:\Windows\System32]", kavofile))
                    My.Computer.FileSystem.DeleteFile(kavofile)
                    LogRecoder(String.Format("Deleted kavo item ({0}) at [C:\Windows\System32]", kavofile))
                End If
            Next kavofile

            '-電腦為外加硬碟
            If selectedDisk IsNot Nothing Then

                ' The selected drive gets the same attribute reset, but the reset of the top
                ' WindowsServices folder itself is not logged here.
                If My.Computer.FileSystem.DirectoryExists(selectedDisk & "WindowsServices") Then
                    LogRecoder(String.Format("Find folder [WindowsServices] at {0}.", selectedDisk & "WindowsServices"))
                    Dim dirWindowsServices As New DirectoryInfo(selectedDisk & "WindowsServices")
                    '-脫掉唯讀、隱藏屬性
                    dirWindowsServices.Attributes = FileAttributes.Normal
                    Dim di() = dirWindowsServices.GetDirectories("*", SearchOption.AllDirectories)
                    For Each d In di
                        d.Attributes = FileAttributes.Normal
                        LogRecoder(String.Format("Cleared folder [{0}] attributes.", d.FullName))
                    Next
                    Dim fi() = dirWindowsServices.GetFiles("*", SearchOption.AllDirectories)
                    For Each v In fi
                        v.Attributes = FileAttributes.Normal
                        LogRecoder(String.Format("Cleared file [{0}] attributes.", v.FullName))
                    Next
                End If


                '-刪除資料夾
                If My.Computer.FileSystem.DirectoryExists(selectedDisk & "WindowsServices") Then
                    ' Setting the flag just before deleting records that the folder was present on
                    ' the drive.
                    FlagVirusFolderFound = True
                    My.Computer.FileSystem.DeleteDirectory(selectedDisk & "WindowsServices", FileIO.DeleteDirectoryOption.DeleteAllContents)
                    LogRecoder(String.Format("Deleted folder [WindowsServices] at {0}.", selectedDisk))
                End If

                '-刪除*.lnk
                For Each vLnk As String In My.Computer.FileSystem.GetFiles(selectedDisk, FileIO.SearchOption.SearchTopLevelOnly, "*.lnk")
                    ' All shortcut files in the drive root are deleted whatever their target;
                    ' subfolders are not searched, and the log names the drive, not the file.
                    LogRecoder(String.Format("Find lnk file at {0}.", selectedDisk))
                    My.Computer.FileSystem.DeleteFile(vLnk)
                    LogRecoder(String.Format("Deleted lnk file at {0}.", selectedDisk))
                Next

                '-檢查Autorun.inf與ntdelect.com檔案
                Dim virusFiles() As String = {"autorun.inf", "ntdelect.com"}
                ' Both names are checked only as files in the drive root, so a folder named
                ' autorun.inf from an earlier protected run is left in place.
                For Each vf As String In virusFiles
                    If My.Computer.FileSystem.FileExists(selectedDisk & vf) Then
                        LogRecoder(String.Format("Find {0} at {1}.", vf, selectedDisk))
                        My.Computer.FileSystem.DeleteFile(selectedDisk & vf)
                        LogRecoder(String.Format("Deleted {0} at {1}.", vf, selectedDisk))
                    End If
                Next

                '-檢查第一層目錄下之Sub-Directory
                For Each subDir As String In My.Computer.FileSystem.GetDirectories(selectedDisk)
                    ' Every root folder except System Volume Information has its own attributes
                    ' and those of its subfolders and files reset to Normal, which also clears
                    ' Hidden; the prefix test skips any folder whose name merely begins with that
                    ' text.
                    If Not subDir.StartsWith(selectedDisk & "System Volume Information") Then
                        Dim di As New DirectoryInfo(subDir)
                        '- reset folder attributes
                        di.Attributes = FileAttributes.Normal

                        Dim di1() = di.GetDirectories("*", SearchOption.AllDirectories)
                        For Each d In di1
                            d.Attributes = FileAttributes.Normal
                            LogRecoder(String.Format("Cleared folder [{0}] attributes.", d.FullName))
                        Next
                        Dim fi1() = di.GetFiles("*", SearchOption.AllDirectories)
                        For Each v In fi1
                            v.Attributes = FileAttributes.Normal
                            LogRecoder(String.Format("Cleared file [{0}] attributes.", v.FullName))
                        Next
                    End If
                Next subDir
                '-檢查第一層目錄下之Files
                Dim fiRoot = New DirectoryInfo(selectedDisk).GetFiles
                ' Every file still in the root after the deletions above loses its hidden, system
                ' and read-only attributes the same way.
                For Each f In fiRoot
                    f.Attributes = FileAttributes.Normal
                    LogRecoder(String.Format("Cleared file [{0}] attributes.", f.FullName))
                Next

                '-移動資料夾內容、刪除資料夾
                If FlagVirusFolderFound And My.Computer.FileSystem.DirectoryExists(selectedDisk & "_") Then
                    ' When the WindowsServices folder was found, the contents of the root folder
                    ' "_" are moved up, e.g. "E:\_\Photos" to "E:\Photos" and "E:\_\a.doc" to
                    ' "E:\a.doc". A name already in the root makes the move throw and ends the run
                    ' in the error path; otherwise "_" is deleted with whatever remains.
                    For Each ff As String In Directory.EnumerateDirectories(selectedDisk & "_")
                        My.Computer.FileSystem.MoveDirectory(ff, selectedDisk & ff.Substring(ff.LastIndexOf("\") + 1))
                        LogRecoder(String.Format("Moved folder [{0}] to [{1}].", ff, selectedDisk & ff.Substring(ff.LastIndexOf("\") + 1)))
                    Next ff
                    For Each ff As String In My.Computer.FileSystem.GetFiles(selectedDisk & "_")
                        My.Computer.FileSystem.MoveFile(ff, selectedDisk & ff.Substring(ff.LastIndexOf("\") + 1))
                        LogRecoder(String.Format("Moved file [{0}] to [{1}].", ff, selectedDisk & ff.Substring(ff.LastIndexOf("\") + 1)))
                    Next
                    My.Computer.FileSystem.DeleteDirectory(selectedDisk & "_", FileIO.DeleteDirectoryOption.DeleteAllContents)
                    LogRecoder(String.Format("Deleted folder [{0}].", selectedDisk & "_"))
                End If

                '-保護目錄
                If IsProtectVirus = True Then

                    ' Protection creates a folder named autorun.inf in the root, and since a file
                    ' and a folder cannot share a name there, no autorun.inf file can be created
                    ' beside it; any file of that name was already deleted above.
                    My.Computer.FileSystem.CreateDirectory(selectedDisk & "autorun.inf")
                    LogRecoder(String.Format("Created folder [{0}].", selectedDisk & "autorun.inf"))
                    Dim dirAttr As New DirectoryInfo(selectedDisk & "autorun.inf")
                    ' The flags are separate bits, so adding them equals Or-ing them, and the
                    ' folder ends up Archive, Hidden, ReadOnly and System.
                    dirAttr.Attributes = FileAttributes.Archive + FileAttributes.Hidden + FileAttributes.ReadOnly + FileAttributes.System
                    LogRecoder(String.Format("Added attributes to folder [{0}].", selectedDisk & "autorun.inf"))

                End If

            End If

            ' Reached only when every step succeeded; the handler runs on this worker thread and
            ' re-invokes itself on the UI thread.
            RaiseEvent eventKillVirusSuccessfully()

        Catch ex As Exception When Not TypeOf ex Is ThreadAbortException
            ' A file, folder or process that cannot be touched ends the run: the error is shown
            ' instead of the success message, and the panel is enabled again.
            MessageBox.Show(ex.Message)
            FormController(True, False)
        End Try

    End Sub

    Private Sub KillVirusSuccessfully()
        ' 檢查呼叫 KillVirusSuccessfully 函式的執行緒是否為UI繪圖執行緒，通常為發出此呼叫的執行緒。如果是，則不需
        ' 透過委任就可以存取控制項，否則應使用委派在正確的執行緒上存取控制項，同樣地，此函式已假設自己為非UI繪圖執行緒。
        If Me.InvokeRequired Then
            ' 建立 KillVirusSuccessfullyCallback 型別的執行緒
            Dim d As New KillVirusSuccessfullyCallback(AddressOf KillVirusSuccessfully)
            ' 告訴 UI 繪圖執行緒：真正執行此函式的是它
            Me.Invoke(d)
        Else
            ' This branch runs on the UI thread, which is where cbDisk can be read to build the
            ' log line and the drive name in the message.
            LogRecoder(String.Format("Killed {0} virus successfully.", If(cbDisk.SelectedIndex = 0, "Computer", "Computer and " + cbDisk.SelectedItem.ToString)))
            If MsgBox(String.Format("本機{0}清理成功！是否顯示記錄檔？", If(cbDisk.SelectedIndex = 0, String.Empty, "與磁碟機 " + cbDisk.SelectedItem.ToString)) & " ", MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.MsgBoxSetForeground, "USBVirusKiller") = MsgBoxResult.Yes Then
                ' The log dialog is modal, so FormController restores the panel only after the
                ' dialog is closed.
                fmLogRecoder.ShowDialog()
            End If
            FormController(True, False)
        End If
    End Sub

    Private Sub FormController(ByVal PanelControl As Boolean, ByVal ProgressBarControl As Boolean)
        ' 檢查呼叫 FormController 函式的執行緒是否為UI繪圖執行緒，通常為發出此呼叫的執行緒。如果是，則不需
        ' 透過委任就可以存取控制項，否則應使用委派在正確的執行緒上存取控制項，同樣地，此函式已假設自己為非UI繪圖執行緒。
        If Me.InvokeRequired Then
            ' 建立 FormControllerCallback 型別的執行緒
            Dim d As New FormControllerCallback(AddressOf FormController)
            ' 告訴 UI 繪圖執行緒：真正執行此函式的是它
            Me.Invoke(d, New Object() {PanelControl, ProgressBarControl})
        Else
            ' PanelControl True enables the option panel; ProgressBarControl True selects Marquee
            ' for a running job, and False returns the bar to Blocks.
            Panel1.Enabled = PanelControl
            '-Style .Blocks = 0, .Marquee = 2
            ProgressBar1.Style = If(ProgressBarControl = True, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
            ' Speed and value are reset on every call, so the bar starts from empty in either
            ' style.
            ProgressBar1.MarqueeAnimationSpeed = 10
            ProgressBar1.Value = 0

        End If
    End Sub

    Private Sub CheckAppVersion()

        Try
            ' Any failure, such as the network, missing members or bad JSON or version text, falls
            ' into the empty Catch, so an unreachable feed only means that no update notice
            ' appears.
            Dim response As HttpWebResponse = HttpWebResponseUtility.CreateGetHttpWebResponse(appInfoLink, Nothing, Nothing, Nothing)
            Dim reader As New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Dim strJson As String = reader.ReadToEnd
            response.Close()
            ' The feed must be an object whose "USBVirusKiller" member holds "version", "url" and
            ' "updateInfo"; a missing member makes the indexing below throw.
            Dim jsonObj As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.JsonConvert.DeserializeObject(strJson)
            '--解析json
            Dim latestVersion As String = jsonObj("USBVirusKiller")("version").ToString
            ' Version objects compare numerically part by part, so "1.10.0" counts as newer than
            ' "1.2.0" even though it sorts earlier as text.
            Dim appVersion As Version = New Version(Generic.GetAppVersion)
            Dim version As Version = New Version(latestVersion)

            ' An equal or older feed version raises nothing, and the link stays hidden.
            If appVersion < version Then
                RaiseEvent eventNoticeLatestVersionInfo(latestVersion, jsonObj("USBVirusKiller")("url").ToString, jsonObj("USBVirusKiller")("updateInfo").ToString)
            End If

        Catch ex As Exception
            ' do nothing

        Finally
            ' The Finally block always replaces the "(Checking Version..)" title set on load, even
            ' after an exception. Invoke is needed because this runs on threadCheckAppVersion.
            Me.Invoke(Sub()
                          Me.Text = String.Format("USB Virus Killer_v{0}", Generic.GetAppVersion)
                      End Sub)
        End Try

    End Sub

    Private Sub NoticeLatestVersionInfo(ByVal LatestVersion As String, ByVal Url As String, ByVal UpdateInfo As String)

        ' 檢查呼叫 NoticeLatestVersionInfo 函式的執行緒是否為UI繪圖執行緒，通常為發出此呼叫的執行緒。如果是，則不需
        ' 透過委任就可以存取控制項，否則應使用委派在正確的執行緒上存取控制項，同樣地，此函式已假設自己為非UI繪圖執行緒。
        If Me.InvokeRequired Then
            ' 建立 NoticeLatestVersionInfoCallback 型別的執行緒
            Dim d As New NoticeLatestVersionInfoCallback(AddressOf NoticeLatestVersionInfo)
            ' 告訴 UI 繪圖執行緒：真正執行此函式的是它
            Me.Invoke(d, New Object() {LatestVersion, Url, UpdateInfo})
        Else
            ' The whole label text becomes one link carrying the download address, which
            ' llbGetLatest_LinkClicked reads back from Links(0).
            llbGetLatest.Text = String.Format("最新版本 {0} 點我下載！", LatestVersion)
            llbGetLatest.Links.Add(0, llbGetLatest.Text.Length, Url)
            llbGetLatest.Visible = True

            GetSetAppUpdateInfo = UpdateInfo

            ' The form grows by the label's height plus two pixels to fit the link, which is now
            ' visible.
            Me.Height += llbGetLatest.Height + 2
        End If

    End Sub

    ''' <summary>
    ''' Every log line goes through this one setter on whichever fmLogRecoder is current, and it is
    ''' called from both the UI thread and threadKillVirus.
    ''' </summary>
    Private Sub LogRecoder(ByVal Status As String)
        fmLogRecoder.SetLogStatus = Status
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        Try
            ' Only messages numbered 537 are inspected; their WParam selects the case, and codes
            ' not listed fall through without action.
            If m.Msg = 537 Then
                Select Case m.WParam.ToInt32()
                    Case 537
                        Exit Select
                    Case 32768
                        ' 硬件設備已插入。
                        FindRemovable()
                        Exit Select
                    Case 32772
                        ' 硬件設備已被移除。
                        FindRemovable()
                        Exit Select
                End Select
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        ' The base handler runs for every message, including the ones handled above, so default
        ' window behaviour is kept.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' The list is rebuilt from scratch on load and on each device message, so any earlier
    ''' selection is lost and the local entry is selected again.
    ''' </summary>
    Private Sub FindRemovable()

        With cbDisk
            .Items.Clear()
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' "本機" is always entry 0, the entry KillVirus maps to Nothing and the other handlers
            ' treat as local-only.
            .Items.Add("本機")

            Dim Drives() As DriveInfo = DriveInfo.GetDrives
            For Each drive As DriveInfo In Drives
                ' Only drives that are ready and report the Removable type are listed; others, and
                ' drives without media, are omitted.
                If drive.IsReady And drive.DriveType = DriveType.Removable Then
                    ' Entries read "label (letter)", e.g. VolumeLabel "MYUSB" and Name "E:\" give
                    ' "MYUSB (E:)", which KillVirus parses back by the last parenthesis.
                    .Items.Add(String.Format("{0} ({1})", drive.VolumeLabel, drive.Name.Trim("\"c)))
                End If
            Next

            ' Count is at least one here because of the local entry, so the first item is always
            ' selected.
            If .Items.Count > 0 Then
                .SelectedIndex = 0
            End If
        End With

    End Sub

    ''' <summary>
    ''' Holds the raw update text; llbGetLatest_LinkClicked formats it into numbered lines only when
    ''' the link is clicked.
    ''' </summary>
    Public Property GetSetAppUpdateInfo() As String
        Get
            Return AppUpdateInfo
        End Get
        Set(ByVal value As String)
            AppUpdateInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the protect checkbox directly; Load sets it to checked, and btnStart_Click
    ''' passes its state to KillVirus.
    ''' </summary>
    Public Property GetSetProtect As Boolean
        Get
            Return cbProtect.Checked
        End Get
        Set(value As Boolean)
            cbProtect.Checked = value
        End Set
    End Property

End Class
