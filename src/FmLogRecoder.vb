' A log window that collects timestamped status rows in a two-column list and lets the user copy
' them to the clipboard or export them to a text file. Other code adds rows by assigning
' SetLogStatus, which can be called from any thread. Copying or exporting sets a flag, and closing
' the window while that flag is unset asks for confirmation.
Imports YanLib.Core

Public Class FmLogRecoder
    ''' <summary>
    ''' Only the copy and export handlers set this flag, and it is never reset, so later rows do not
    ''' bring back the close warning.
    ''' </summary>
    Private alreadyCopyOrSaveLog As Boolean = False

    Public Sub New()

        ' 這項呼叫為設計工具所需的。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Dim header1 As New ColumnHeader()
        Dim header2 As New ColumnHeader()
        header1.Text = "時間"
        header1.TextAlign = HorizontalAlignment.Left
        header1.Width = 200
        header2.Text = "狀態"
        header2.TextAlign = HorizontalAlignment.Left
        header2.Width = 400

        ListView1.Items.Clear()
        ListView1.FullRowSelect = True
        ListView1.View = View.Details
        ' Column order matches each row: the item's Text is the time, and its first added subitem
        ' is the status.
        ListView1.Columns.AddRange(New ColumnHeader() {header1, header2})
    End Sub

    Private Sub FmLogRecoder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Set Menu Primary Text/Image
        FunctionToolStripMenuItem.Text = "功能"
        FunctionToolStripMenuItem.Image = My.Resources._Function
        CopyToClipboardToolStripMenuItem.Text = "複製至剪貼簿"
        CopyToClipboardToolStripMenuItem.Image = My.Resources.CopyToClipboard
        ExportToFileToolStripMenuItem.Text = "匯出至檔案"
        ExportToFileToolStripMenuItem.Image = My.Resources.ExportToFile

        ' KeyPreview lets Escape reach the form's KeyDown even while the list has focus.
        Me.KeyPreview = True
        Me.TopMost = True
        FormSettings.SetAttributes(Me, ContentAlignment.MiddleCenter, FormBorderStyle.Fixed3D, My.Resources.Icon_Log, False, False, Nothing, "USBVirusKiller Log Recoder")
    End Sub

    Private Sub FmLogRecoder_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyData
            ' Closing this way still raises FormClosing, so the unsaved-log prompt applies.
            Case Keys.Escape : Close()
        End Select
    End Sub

    Private Sub FmLogRecoder_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If alreadyCopyOrSaveLog = False Then
            Dim result = MsgBox("尚未複製或儲存紀錄，若關閉視窗紀錄將會遺失且無法再檢閱。" & vbCrLf & vbCrLf & "確認離開？", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.MsgBoxSetForeground, "USBVirusKiller")
            If result = MsgBoxResult.No Then
                ' Answering No cancels the close and keeps the log open for copying or export.
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim LogData As String = String.Empty
        For Each item As ListViewItem In ListView1.Items
            ' Each row becomes one "time - status" line ending in CRLF, so an empty list gives an
            ' empty string.
            LogData += String.Format("{0} - {1}" & vbCrLf, item.SubItems(0).Text, item.SubItems(1).Text)
        Next

        Clipboard.Clear()
        Clipboard.SetText(LogData)
        alreadyCopyOrSaveLog = True
        MsgBox("複製至剪貼簿成功！", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "USBVirusKiller")
    End Sub

    Private Sub ExportToFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportToFileToolStripMenuItem.Click
        Dim LogData As String = String.Empty
        For Each item As ListViewItem In ListView1.Items
            LogData += String.Format("{0} - {1}" & vbCrLf, item.SubItems(0).Text, item.SubItems(1).Text)
        Next

        ' The file name is stamped to the second, so two exports in the same second to one folder
        ' share a path, and the second overwrites the first.
        Dim filepath As String = Dialogs.FolderBrowserDialog("選擇匯出目錄", "", True) & String.Format("\USBVirusKiller_{0}.txt", Format(Date.Now, "yyyyMMddHHmmss"))

        My.Computer.FileSystem.WriteAllText(filepath, LogData, False)
        alreadyCopyOrSaveLog = True
        ' Only the text after the last backslash, the file name, is shown.
        If MsgBox(String.Format("檔案 ({0}) 匯出成功！是否立即檢視？", filepath.Split("\"c).Last), MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground + MsgBoxStyle.YesNo, "USBVirusKiller") = MsgBoxResult.Yes Then
            Process.Start(filepath)
        End If

    End Sub

    '----------監控更新列表----------
    Private Delegate Sub AddListViewItemCallback(ByVal Item As ListViewItem)
    Private Sub AddListViewItem(ByVal Item As ListViewItem)
        ' Off the UI thread, Invoke re-enters this method synchronously on the UI thread, where
        ' InvokeRequired is False and the item is added.
        If Me.InvokeRequired Then
            Dim d As AddListViewItemCallback = New AddListViewItemCallback(AddressOf AddListViewItem)
            Me.Invoke(d, New Object() {Item})
        Else
            ListView1.Items.Add(Item)
        End If
    End Sub

    ''' <summary>
    ''' Each assignment appends one row, for example "done" becomes a row of the current time and
    ''' "done".
    ''' </summary>
    Public WriteOnly Property SetLogStatus() As String
        Set(value As String)
            Dim newItem As New ListViewItem()
            newItem.Text = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            newItem.SubItems.Add(value)
            AddListViewItem(newItem)
        End Set
    End Property
End Class
