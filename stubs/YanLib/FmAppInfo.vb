' Stand-in for the YanLib library (YanLib.AppInfo): the program's info dialog.
Namespace AppInfo

    Public Class FmAppInfo
        Inherits Form

        ''' <summary>
        ''' What the dialog shows; set before ShowDialog.
        ''' </summary>
        Public Class Info
            Public appName As String
            Public appVersion As String
            Public appImage As Image
            Public formText As String
            Public appIcon As Icon
        End Class

        Public ReadOnly appInfo As New Info

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Text = appInfo.formText
            Icon = appInfo.appIcon
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(260, 100)
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(180, 66)}
            Controls.Add(New PictureBox With {.Image = appInfo.appImage, .Location = New Point(12, 12), .Size = New Size(48, 48), .SizeMode = PictureBoxSizeMode.Zoom})
            Controls.Add(New Label With {.Text = appInfo.appName, .Location = New Point(72, 12), .AutoSize = True})
            Controls.Add(New Label With {.Text = appInfo.appVersion, .Location = New Point(72, 36), .AutoSize = True})
            Controls.Add(ok)
            AcceptButton = ok
            MyBase.OnLoad(e)
        End Sub
    End Class

End Namespace
