' Modal dialog that collects one rack ID. The caller opens it through the ShowDialog overload,
' which may prefill the text box and enables or disables it. OK or Enter stores the text in
' RackID, and Cancel clears it, so the caller reads RackID after the dialog closes.
Imports System.Drawing.Drawing2D

Public Class frmRackID

    Private sRackID As String

    Public Property RackID As String
        Get
            Return sRackID
        End Get
        Set(value As String)
            sRackID = value
        End Set
    End Property

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        sRackID = txtRack1.Text
        ' Setting DialogResult closes the modal dialog and becomes the value ShowDialog returns.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' The sRackID parameter hides the field, so prefilling changes only the text box. The field
    ''' changes only on OK or Cancel.
    ''' </summary>
    Public Overloads Function ShowDialog(ByRef owner As IWin32Window, sRackID As String, ByVal blrack1enabled As Boolean) As Object

        If blrack1enabled Then
            Me.txtRack1.Text = sRackID
        End If

        lblRack1.Enabled = blrack1enabled
        txtRack1.Enabled = blrack1enabled

        ' Returns the base DialogResult, boxed as Object.
        Return MyBase.ShowDialog
    End Function

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Clears the field so that a caller reading RackID after Cancel gets an empty string.
        sRackID = String.Empty

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub txtRack1_KeyUp(sender As Object, e As KeyEventArgs) Handles txtRack1.KeyUp
        Try
            If e.KeyCode = Keys.Enter Then
                ' Passes Nothing for sender and e, which is fine because the OK handler uses
                ' neither.
                Call btnOK_Click(Nothing, Nothing)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtRack1_TextChanged( sender As Object,  e As EventArgs) Handles txtRack1.TextChanged

    End Sub
End Class
