<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdvancedForm))
        Me.ChckdLstBxGMEVersion = New System.Windows.Forms.CheckedListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TxtBxIPAddress = New System.Windows.Forms.TextBox()
        Me.BtnUpdateIP = New System.Windows.Forms.Button()
        Me.BtnRestoreDefault = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ChckdLstBxGMEVersion
        '
        Me.ChckdLstBxGMEVersion.CheckOnClick = True
        Me.ChckdLstBxGMEVersion.FormattingEnabled = True
        Me.ChckdLstBxGMEVersion.Items.AddRange(New Object() {"Onshore", "Offshore", "Unicontrol box"})
        Me.ChckdLstBxGMEVersion.Location = New System.Drawing.Point(5, 20)
        Me.ChckdLstBxGMEVersion.Name = "ChckdLstBxGMEVersion"
        Me.ChckdLstBxGMEVersion.Size = New System.Drawing.Size(131, 49)
        Me.ChckdLstBxGMEVersion.TabIndex = 114
        Me.ChckdLstBxGMEVersion.ThreeDCheckBoxes = True
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.Controls.Add(Me.ChckdLstBxGMEVersion)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(142, 88)
        Me.GroupBox1.TabIndex = 116
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GME-700 version"
        '
        'GroupBox2
        '
        Me.GroupBox2.AutoSize = True
        Me.GroupBox2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox2.Controls.Add(Me.BtnUpdateIP)
        Me.GroupBox2.Controls.Add(Me.TxtBxIPAddress)
        Me.GroupBox2.Location = New System.Drawing.Point(161, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(111, 88)
        Me.GroupBox2.TabIndex = 117
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "IP-address"
        '
        'TxtBxIPAddress
        '
        Me.TxtBxIPAddress.AutoCompleteCustomSource.AddRange(New String() {"192.168.42.137", "192.168.42.138"})
        Me.TxtBxIPAddress.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.TxtBxIPAddress.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TxtBxIPAddress.Location = New System.Drawing.Point(5, 20)
        Me.TxtBxIPAddress.Name = "TxtBxIPAddress"
        Me.TxtBxIPAddress.Size = New System.Drawing.Size(100, 20)
        Me.TxtBxIPAddress.TabIndex = 115
        '
        'BtnUpdateIP
        '
        Me.BtnUpdateIP.AutoSize = True
        Me.BtnUpdateIP.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BtnUpdateIP.Location = New System.Drawing.Point(28, 46)
        Me.BtnUpdateIP.Name = "BtnUpdateIP"
        Me.BtnUpdateIP.Size = New System.Drawing.Size(52, 23)
        Me.BtnUpdateIP.TabIndex = 116
        Me.BtnUpdateIP.Text = "Update"
        Me.BtnUpdateIP.UseVisualStyleBackColor = True
        '
        'BtnRestoreDefault
        '
        Me.BtnRestoreDefault.AutoSize = True
        Me.BtnRestoreDefault.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BtnRestoreDefault.Location = New System.Drawing.Point(89, 106)
        Me.BtnRestoreDefault.Name = "BtnRestoreDefault"
        Me.BtnRestoreDefault.Size = New System.Drawing.Size(101, 23)
        Me.BtnRestoreDefault.TabIndex = 118
        Me.BtnRestoreDefault.Text = "Restore to default"
        Me.BtnRestoreDefault.UseVisualStyleBackColor = True
        '
        'AdvancedForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(435, 221)
        Me.Controls.Add(Me.BtnRestoreDefault)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdvancedForm"
        Me.Text = "Advanced"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ChckdLstBxGMEVersion As CheckedListBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents BtnUpdateIP As Button
    Friend WithEvents TxtBxIPAddress As TextBox
    Friend WithEvents BtnRestoreDefault As Button
End Class
