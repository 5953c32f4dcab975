''' <summary>
''' The small window shown over the full-screen decoding view; its button leaves full screen.
''' </summary>
Public Class frmClose
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The form does not close itself, so a handler of CloseMe must close or hide it.
    ''' </summary>
    Public Event CloseMe()

    Friend WithEvents btnClose As System.Windows.Forms.Button

    Public Sub New()
        btnClose = New System.Windows.Forms.Button
        btnClose.Dock = DockStyle.Fill
        btnClose.Text = "Close Full Screen"
        Controls.Add(btnClose)
        ' Borderless, kept off the taskbar and topmost at the top-left corner, so it stays above
        ' the full-screen view.
        ClientSize = New System.Drawing.Size(140, 40)
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Location = New System.Drawing.Point(0, 0)
        TopMost = True
        Name = "frmClose"
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        RaiseEvent CloseMe()
    End Sub

End Class
