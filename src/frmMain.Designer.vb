<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cmdShutDownNow = New System.Windows.Forms.Button
        Me.tmrCountdown = New System.Windows.Forms.Timer(Me.components)
        Me.grpConfig = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.vScrChange = New System.Windows.Forms.VScrollBar
        Me.txtHour = New System.Windows.Forms.TextBox
        Me.lblTime1 = New System.Windows.Forms.Label
        Me.txtAMPM = New System.Windows.Forms.TextBox
        Me.chkEnabled = New System.Windows.Forms.CheckBox
        Me.txtMin = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.lblTime = New System.Windows.Forms.Label
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmdSysTray = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.cmdJoinCommunity = New System.Windows.Forms.Button
        Me.grpConfig.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdShutDownNow
        '
        Me.cmdShutDownNow.Location = New System.Drawing.Point(6, 156)
        Me.cmdShutDownNow.Name = "cmdShutDownNow"
        Me.cmdShutDownNow.Size = New System.Drawing.Size(90, 30)
        Me.cmdShutDownNow.TabIndex = 6
        Me.cmdShutDownNow.Text = "Shutdown Now"
        Me.cmdShutDownNow.UseVisualStyleBackColor = True
        '
        'tmrCountdown
        '
        Me.tmrCountdown.Enabled = True
        '
        'grpConfig
        '
        Me.grpConfig.BackColor = System.Drawing.Color.Transparent
        Me.grpConfig.Controls.Add(Me.Label1)
        Me.grpConfig.Controls.Add(Me.vScrChange)
        Me.grpConfig.Controls.Add(Me.txtHour)
        Me.grpConfig.Controls.Add(Me.lblTime1)
        Me.grpConfig.Controls.Add(Me.txtAMPM)
        Me.grpConfig.Controls.Add(Me.chkEnabled)
        Me.grpConfig.Controls.Add(Me.txtMin)
        Me.grpConfig.Controls.Add(Me.TextBox1)
        Me.grpConfig.Font = New System.Drawing.Font("Kristen ITC", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpConfig.ForeColor = System.Drawing.SystemColors.Control
        Me.grpConfig.Location = New System.Drawing.Point(6, 93)
        Me.grpConfig.Name = "grpConfig"
        Me.grpConfig.Size = New System.Drawing.Size(307, 57)
        Me.grpConfig.TabIndex = 7
        Me.grpConfig.TabStop = False
        Me.grpConfig.Text = " Option"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(179, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(122, 16)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "www.shutdown-tools.example"
        '
        'vScrChange
        '
        Me.vScrChange.LargeChange = 1
        Me.vScrChange.Location = New System.Drawing.Point(150, 21)
        Me.vScrChange.Maximum = 2
        Me.vScrChange.Name = "vScrChange"
        Me.vScrChange.Size = New System.Drawing.Size(17, 20)
        Me.vScrChange.TabIndex = 5
        Me.vScrChange.Value = 1
        '
        'txtHour
        '
        Me.txtHour.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtHour.Location = New System.Drawing.Point(84, 22)
        Me.txtHour.MaxLength = 2
        Me.txtHour.Name = "txtHour"
        Me.txtHour.Size = New System.Drawing.Size(15, 15)
        Me.txtHour.TabIndex = 2
        '
        'lblTime1
        '
        Me.lblTime1.AutoSize = True
        Me.lblTime1.BackColor = System.Drawing.Color.White
        Me.lblTime1.Location = New System.Drawing.Point(99, 21)
        Me.lblTime1.Name = "lblTime1"
        Me.lblTime1.Size = New System.Drawing.Size(11, 16)
        Me.lblTime1.TabIndex = 9
        Me.lblTime1.Text = ":"
        '
        'txtAMPM
        '
        Me.txtAMPM.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAMPM.Location = New System.Drawing.Point(124, 22)
        Me.txtAMPM.MaxLength = 2
        Me.txtAMPM.Name = "txtAMPM"
        Me.txtAMPM.Size = New System.Drawing.Size(23, 15)
        Me.txtAMPM.TabIndex = 4
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(6, 21)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(71, 20)
        Me.chkEnabled.TabIndex = 0
        Me.chkEnabled.Text = "Enabled"
        Me.chkEnabled.UseVisualStyleBackColor = True
        '
        'txtMin
        '
        Me.txtMin.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMin.Location = New System.Drawing.Point(108, 22)
        Me.txtMin.MaxLength = 2
        Me.txtMin.Name = "txtMin"
        Me.txtMin.Size = New System.Drawing.Size(15, 15)
        Me.txtMin.TabIndex = 3
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(81, 19)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(70, 22)
        Me.TextBox1.TabIndex = 18
        Me.TextBox1.TabStop = False
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTime.ForeColor = System.Drawing.Color.Blue
        Me.lblTime.Location = New System.Drawing.Point(42, 9)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(0, 18)
        Me.lblTime.TabIndex = 8
        '
        'NotifyIcon
        '
        Me.NotifyIcon.Text = "SysTry"
        Me.NotifyIcon.Visible = True
        '
        'cmdSysTray
        '
        Me.cmdSysTray.Location = New System.Drawing.Point(223, 156)
        Me.cmdSysTray.Name = "cmdSysTray"
        Me.cmdSysTray.Size = New System.Drawing.Size(90, 30)
        Me.cmdSysTray.TabIndex = 7
        Me.cmdSysTray.Text = "StstemTray"
        Me.cmdSysTray.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(6, 7)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(307, 80)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'cmdJoinCommunity
        '
        Me.cmdJoinCommunity.Location = New System.Drawing.Point(108, 156)
        Me.cmdJoinCommunity.Name = "cmdJoinCommunity"
        Me.cmdJoinCommunity.Size = New System.Drawing.Size(102, 30)
        Me.cmdJoinCommunity.TabIndex = 10
        Me.cmdJoinCommunity.Text = "Join Community"
        Me.cmdJoinCommunity.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(318, 193)
        Me.Controls.Add(Me.cmdJoinCommunity)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdSysTray)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.grpConfig)
        Me.Controls.Add(Me.cmdShutDownNow)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "K - Auto Shutdown"
        Me.grpConfig.ResumeLayout(False)
        Me.grpConfig.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdShutDownNow As System.Windows.Forms.Button
    Friend WithEvents tmrCountdown As System.Windows.Forms.Timer
    Friend WithEvents grpConfig As System.Windows.Forms.GroupBox
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents txtHour As System.Windows.Forms.TextBox
    Friend WithEvents txtMin As System.Windows.Forms.TextBox
    Friend WithEvents txtAMPM As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents lblTime1 As System.Windows.Forms.Label
    Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents cmdSysTray As System.Windows.Forms.Button
    Friend WithEvents vScrChange As System.Windows.Forms.VScrollBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdJoinCommunity As System.Windows.Forms.Button

End Class
