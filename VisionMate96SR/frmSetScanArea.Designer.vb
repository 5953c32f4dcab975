<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetScanArea
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Form Designer için gerekli
    Private components As System.ComponentModel.IContainer

    'NOT: Aşağıdaki yordam Windows Form Tasarımcısı için gereklidir
    'Windows Form Tasarımcısını kullanarak değiştirilebilir.  
    'Kod düzenleyicisini kullanarak değiştirmeyin.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetScanArea))
        Me.picFullScan = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.SystemToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemReScan = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSaveClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemClose = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.picFullScan, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'picFullScan
        '
        Me.picFullScan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picFullScan.Location = New System.Drawing.Point(0, 24)
        Me.picFullScan.Name = "picFullScan"
        Me.picFullScan.Size = New System.Drawing.Size(557, 543)
        Me.picFullScan.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFullScan.TabIndex = 0
        Me.picFullScan.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SystemToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(557, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'SystemToolStripMenuItem
        '
        Me.SystemToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSystemReScan, Me.ToolStripSeparator1, Me.mnuSaveClose, Me.mnuSystemClose})
        Me.SystemToolStripMenuItem.Name = "SystemToolStripMenuItem"
        Me.SystemToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
        Me.SystemToolStripMenuItem.Text = "System"
        '
        'mnuSystemReScan
        '
        Me.mnuSystemReScan.Name = "mnuSystemReScan"
        Me.mnuSystemReScan.Size = New System.Drawing.Size(170, 22)
        Me.mnuSystemReScan.Text = "Scan"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(167, 6)
        '
        'mnuSaveClose
        '
        Me.mnuSaveClose.Name = "mnuSaveClose"
        Me.mnuSaveClose.Size = New System.Drawing.Size(170, 22)
        Me.mnuSaveClose.Text = "Save and Close"
        '
        'mnuSystemClose
        '
        Me.mnuSystemClose.Name = "mnuSystemClose"
        Me.mnuSystemClose.Size = New System.Drawing.Size(170, 22)
        Me.mnuSystemClose.Text = "Discard and Close"
        '
        'frmSetScanArea
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(557, 567)
        Me.Controls.Add(Me.picFullScan)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSetScanArea"
        Me.Text = "Set Rack ROI"
        CType(Me.picFullScan, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picFullScan As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents SystemToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemReScan As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystemClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveClose As System.Windows.Forms.ToolStripMenuItem
End Class
