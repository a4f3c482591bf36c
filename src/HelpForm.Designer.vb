<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HelpForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblHelp = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LblHelp
        '
        Me.LblHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblHelp.Name = "LblHelp"
        Me.LblHelp.Padding = New System.Windows.Forms.Padding(10)
        Me.LblHelp.TabIndex = 0
        Me.LblHelp.Text = "How to update a GME-700:" & vbCrLf & vbCrLf &
            "1. Connect this computer to the GME-700 and switch the GME-700 on." & vbCrLf &
            "2. Open Advanced options and check the GME-700 version (Onshore or Offshore) and the" & vbCrLf &
            "    GME-700's IP-address; click Update to keep a new address." & vbCrLf &
            "3. Click Start updating. The updater connects, reads the GME-700's id and firmware version" & vbCrLf &
            "    and asks whether to update; click Yes." & vbCrLf &
            "4. Wait until the progress bar reaches 100%: the old firmware is kept as a backup, the id is" & vbCrLf &
            "    written into the new firmware and the GME-700 reboots." & vbCrLf & vbCrLf &
            "Restore to default sets Onshore and 192.168.42.137." & vbCrLf &
            "The unicontrol box can not be updated with this program."
        '
        'HelpForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 220)
        Me.Controls.Add(Me.LblHelp)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HelpForm"
        Me.Text = "Help"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblHelp As Label
End Class
