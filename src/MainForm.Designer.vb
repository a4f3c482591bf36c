<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.BtnGo = New System.Windows.Forms.Button()
        Me.PGBMain = New System.Windows.Forms.ProgressBar()
        Me.LblPercentage = New System.Windows.Forms.Label()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.BackgroundWorkerMain = New System.ComponentModel.BackgroundWorker()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.BtnAdvanced = New System.Windows.Forms.Button()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnGo
        '
        Me.BtnGo.Location = New System.Drawing.Point(144, 48)
        Me.BtnGo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnGo.Name = "BtnGo"
        Me.BtnGo.Size = New System.Drawing.Size(141, 42)
        Me.BtnGo.TabIndex = 0
        Me.BtnGo.Text = "Start updating"
        Me.BtnGo.UseVisualStyleBackColor = True
        '
        'PGBMain
        '
        Me.PGBMain.Location = New System.Drawing.Point(17, 98)
        Me.PGBMain.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PGBMain.Name = "PGBMain"
        Me.PGBMain.Size = New System.Drawing.Size(640, 51)
        Me.PGBMain.TabIndex = 1
        '
        'LblPercentage
        '
        Me.LblPercentage.AutoSize = True
        Me.LblPercentage.Location = New System.Drawing.Point(681, 311)
        Me.LblPercentage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblPercentage.Name = "LblPercentage"
        Me.LblPercentage.Size = New System.Drawing.Size(0, 20)
        Me.LblPercentage.TabIndex = 3
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(26, 22)
        Me.ToolStripLabel1.Text = "ToolStripLabel1"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.StatusLabel.Location = New System.Drawing.Point(0, 30)
        Me.StatusLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(35, 20)
        Me.StatusLabel.TabIndex = 4
        Me.StatusLabel.Text = "Idle"
        '
        'BackgroundWorkerMain
        '
        Me.BackgroundWorkerMain.WorkerSupportsCancellation = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripLabel2})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(674, 30)
        Me.ToolStrip1.TabIndex = 5
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(34, 25)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(41, 25)
        Me.ToolStripLabel2.Text = "Idle"
        '
        'BtnAdvanced
        '
        Me.BtnAdvanced.Location = New System.Drawing.Point(357, 48)
        Me.BtnAdvanced.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnAdvanced.Name = "BtnAdvanced"
        Me.BtnAdvanced.Size = New System.Drawing.Size(156, 42)
        Me.BtnAdvanced.TabIndex = 114
        Me.BtnAdvanced.Text = "Advanced options"
        Me.BtnAdvanced.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(674, 155)
        Me.Controls.Add(Me.BtnAdvanced)
        Me.Controls.Add(Me.BtnGo)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.LblPercentage)
        Me.Controls.Add(Me.PGBMain)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "MainForm"
        Me.Text = "GME700 Updater"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtnGo As Button
    Friend WithEvents PGBMain As ProgressBar
    Friend WithEvents LblPercentage As Label
    Friend WithEvents ToolStripLabel1 As ToolStripLabel
    Friend WithEvents StatusLabel As Label
    Friend WithEvents BackgroundWorkerMain As ComponentModel.BackgroundWorker
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents ToolStripLabel2 As ToolStripLabel
    Friend WithEvents BtnAdvanced As Button
End Class
