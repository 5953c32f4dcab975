' Shows a single tube's code in lblCode, with buttons to copy that text to the clipboard and to
' close.
Imports System.Windows.Forms

Public Class frmSingleTube
    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        Clipboard.SetText(Me.lblCode.Text, TextDataFormat.Text)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
