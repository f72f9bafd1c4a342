<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWarning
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
        Me.lblWarning = New System.Windows.Forms.Label
        Me.prg = New System.Windows.Forms.ProgressBar
        Me.cmdAbort = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblWarning
        '
        Me.lblWarning.Location = New System.Drawing.Point(12, 9)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(294, 36)
        Me.lblWarning.TabIndex = 0
        '
        'prg
        '
        Me.prg.Location = New System.Drawing.Point(12, 48)
        Me.prg.Name = "prg"
        Me.prg.Size = New System.Drawing.Size(294, 20)
        Me.prg.TabIndex = 1
        '
        'cmdAbort
        '
        Me.cmdAbort.Location = New System.Drawing.Point(216, 76)
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.Size = New System.Drawing.Size(90, 30)
        Me.cmdAbort.TabIndex = 2
        Me.cmdAbort.Text = "Abort"
        Me.cmdAbort.UseVisualStyleBackColor = True
        '
        'frmWarning
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(318, 114)
        Me.Controls.Add(Me.cmdAbort)
        Me.Controls.Add(Me.prg)
        Me.Controls.Add(Me.lblWarning)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWarning"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "K - Auto Shutdown"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents prg As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdAbort As System.Windows.Forms.Button

End Class
