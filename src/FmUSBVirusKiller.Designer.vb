<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FmUSBVirusKiller
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbDisk = New System.Windows.Forms.ComboBox()
        Me.cbProtect = New System.Windows.Forms.CheckBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.llbGetLatest = New System.Windows.Forms.LinkLabel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(-3, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "磁碟機："
        '
        'cbDisk
        '
        Me.cbDisk.FormattingEnabled = True
        Me.cbDisk.Location = New System.Drawing.Point(63, 2)
        Me.cbDisk.Name = "cbDisk"
        Me.cbDisk.Size = New System.Drawing.Size(227, 25)
        Me.cbDisk.TabIndex = 1
        '
        'cbProtect
        '
        Me.cbProtect.AutoSize = True
        Me.cbProtect.Location = New System.Drawing.Point(296, 5)
        Me.cbProtect.Name = "cbProtect"
        Me.cbProtect.Size = New System.Drawing.Size(120, 21)
        Me.cbProtect.TabIndex = 2
        Me.cbProtect.Text = "附加保護 (Kavo)"
        Me.cbProtect.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(433, 0)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(47, 28)
        Me.btnStart.TabIndex = 3
        Me.btnStart.Text = "開始"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.btnStart)
        Me.Panel1.Controls.Add(Me.cbDisk)
        Me.Panel1.Controls.Add(Me.cbProtect)
        Me.Panel1.Location = New System.Drawing.Point(12, 10)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(480, 28)
        Me.Panel1.TabIndex = 0
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 44)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(480, 23)
        Me.ProgressBar1.TabIndex = 1
        '
        'llbGetLatest
        '
        Me.llbGetLatest.AutoSize = True
        Me.llbGetLatest.Location = New System.Drawing.Point(329, 79)
        Me.llbGetLatest.Name = "llbGetLatest"
        Me.llbGetLatest.Size = New System.Drawing.Size(172, 17)
        Me.llbGetLatest.TabIndex = 2
        Me.llbGetLatest.TabStop = True
        Me.llbGetLatest.Text = "最新版本 0.0.0.0 點我下載！"
        '
        'FmUSBVirusKiller
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 78)
        Me.Controls.Add(Me.llbGetLatest)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("微軟正黑體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FmUSBVirusKiller"
        Me.Text = "FmUSBVirusKiller"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbDisk As System.Windows.Forms.ComboBox
    Friend WithEvents cbProtect As System.Windows.Forms.CheckBox
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents llbGetLatest As System.Windows.Forms.LinkLabel

End Class
