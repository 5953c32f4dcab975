<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearch))
        Me.btnFindTube = New System.Windows.Forms.Button
        Me.txtFindTube = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblResult = New System.Windows.Forms.Label
        Me.chkIgnoreLeadingZeros = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'btnFindTube
        '
        Me.btnFindTube.Image = CType(resources.GetObject("btnFindTube.Image"), System.Drawing.Image)
        Me.btnFindTube.Location = New System.Drawing.Point(246, 23)
        Me.btnFindTube.Name = "btnFindTube"
        Me.btnFindTube.Size = New System.Drawing.Size(26, 26)
        Me.btnFindTube.TabIndex = 69
        Me.btnFindTube.UseVisualStyleBackColor = True
        '
        'txtFindTube
        '
        Me.txtFindTube.Location = New System.Drawing.Point(90, 26)
        Me.txtFindTube.Name = "txtFindTube"
        Me.txtFindTube.Size = New System.Drawing.Size(151, 20)
        Me.txtFindTube.TabIndex = 68
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(26, 30)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(58, 13)
        Me.Label7.TabIndex = 67
        Me.Label7.Text = "Find Tube:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(44, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 71
        Me.Label1.Text = "Result:"
        '
        'lblResult
        '
        Me.lblResult.AutoSize = True
        Me.lblResult.Location = New System.Drawing.Point(90, 66)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(0, 13)
        Me.lblResult.TabIndex = 72
        '
        'chkIgnoreLeadingZeros
        '
        Me.chkIgnoreLeadingZeros.AutoSize = True
        Me.chkIgnoreLeadingZeros.Location = New System.Drawing.Point(145, 85)
        Me.chkIgnoreLeadingZeros.Name = "chkIgnoreLeadingZeros"
        Me.chkIgnoreLeadingZeros.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkIgnoreLeadingZeros.Size = New System.Drawing.Size(127, 17)
        Me.chkIgnoreLeadingZeros.TabIndex = 73
        Me.chkIgnoreLeadingZeros.Text = "Ignore Leading Zeros"
        Me.chkIgnoreLeadingZeros.UseVisualStyleBackColor = True
        '
        'frmSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(307, 114)
        Me.Controls.Add(Me.chkIgnoreLeadingZeros)
        Me.Controls.Add(Me.lblResult)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnFindTube)
        Me.Controls.Add(Me.txtFindTube)
        Me.Controls.Add(Me.Label7)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearch"
        Me.Text = "Tube Locator"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnFindTube As System.Windows.Forms.Button
    Friend WithEvents txtFindTube As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents chkIgnoreLeadingZeros As System.Windows.Forms.CheckBox
End Class
