' Handlers for buttons and menu items on the main form: copying part of a tab-separated result
' table to the clipboard, keeping two auto-login menu items exclusive, adding and removing custom
' rack sizes, and raising zoom cancel or skip flags. The rack handlers use the rack size combo box
' and row and column inputs, and pass the name to oCustRack. The zoom handlers only set form-level
' flags, so they have effect only where other form code reads those flags. Most handlers catch any
' exception and write it to Trace instead of showing it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Reflection
Imports GemBox.Spreadsheet
Imports Atalasoft.Twain
Imports VMControl
Imports System.Drawing.Drawing2D

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Delegate Sub ReceiveLibCallback(ByVal message As String)

Private Sub btnTableCodesCopy_Click (  ByVal sender As System.Object,   ByVal e As System.EventArgs ) Handles btnTableCodesCopy.Click
    Dim sCurrentTable As String
    Dim sTable As String()
    Dim sResults As String
    Dim sLine As String
    Dim i As Integer

    Try
        ' Trimming removes the trailing line break, which is why the last field has no carriage
        ' return in the loop below.
        sCurrentTable = Trim ( txtResults1.Text )
        sTable = sCurrentTable.Split ( vbTab )
        sResults = String.Empty
        ' Skips the first four tab-separated fields and then takes every second one. For
        ' "a<tab>b<tab>c<tab>d<tab>X<tab>e<tab>Y", fields 4 and 6 give X and Y.
        For i = 4 To sTable.Length - 1 Step 2
            ' Keeps the field up to and including the carriage return and the one character after
            ' it. The last field has no carriage return after the trim and is kept whole. A
            ' carriage return as the last character makes the length run past the end and throws.
            sLine = sTable ( i ).Substring ( 0, If ( sTable ( i ).IndexOf ( ControlChars.Cr ) < 0, sTable ( i ).Length, sTable ( i ).IndexOf ( ControlChars.Cr ) + 2 ) )
            sResults &= sLine
        Next
        ' If fewer than five fields exist, sResults stays empty, Clipboard.SetText raises on an
        ' empty string, and the Catch only traces it.
        Clipboard.SetText ( sResults )
    Catch ex As Exception
        Trace.TraceError ( MethodInfo.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString )
    End Try
End Sub

Private Sub mnuAutoLoginAdmin_Click (  ByVal sender As System.Object,   ByVal e As System.EventArgs ) Handles mnuAutoLoginAdmin.Click
    ' Toggles this item and unchecks the other one, so at most one auto-login mode is checked, but
    ' both may be unchecked.
    mnuAutoLoginAdmin.Checked = Not mnuAutoLoginAdmin.Checked
    If mnuAutoLoginAdmin.Checked Then
        mnuAutoLoginUser.Checked = False
    End If
End Sub

Private Sub mnuAutoLoginUser_Click (  ByVal sender As System.Object,   ByVal e As System.EventArgs ) Handles mnuAutoLoginUser.Click
    mnuAutoLoginUser.Checked = Not mnuAutoLoginUser.Checked
    If mnuAutoLoginUser.Checked Then
        mnuAutoLoginAdmin.Checked = False
    End If
End Sub

Private Sub mnuShowUsers_Click (  ByVal sender As System.Object,   ByVal e As System.EventArgs ) Handles mnuShowUsers.Click
End Sub

Private Sub mnuSystemDecodeNormal_Click (  ByVal sender As System.Object,   ByVal e As System.EventArgs ) Handles mnuSystemDecodeNormal.Click

End Sub

Private Sub PicAdd_Click (  ByVal sender As System.Object,   ByVal e As System.EventArgs ) Handles picAdd.Click
    Dim result As System.Windows.Forms.DialogResult
    Dim sWarning As String
    Dim blReturn As Boolean

    Try
        ' Builds the confirmation text from the typed rack name and the current row and column
        ' values.
        sWarning = "Add Rack '" & cboRackSize1.Text & "'" & vbNewLine & _
                   "Rows = " & numRows1.Value & vbNewLine & _
                   "Cols = " & numCols1.Value & _
                   "?"
        result = (MessageBox.Show ( sWarning,  "Custom Rack", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
        If result = Windows.Forms.DialogResult.Yes Then
            'Call AddCustomRack
            blReturn = oCustRack.AddCustomRack ( cboRackSize1.Text, numRows1.Value, numCols1.Value )
            ' The combo box gets the new name only when AddCustomRack returns True. After a Yes,
            ' both icons are hidden whatever the result.
            If blReturn Then
                cboRackSize1.Items.Add ( cboRackSize1.Text )
            End If
            picAdd.Visible = False
            picRemove.Visible = False
        End If
    Catch ex As Exception
        Trace.TraceError ( MethodInfo.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString )
    End Try
End Sub

Private Sub picRemove_Click (  ByVal sender As System.Object,   ByVal e As System.EventArgs ) Handles picRemove.Click
    Dim sWarning As String
    Dim result As System.Windows.Forms.DialogResult

    Try
        sWarning = "Remove Rack '" & cboRackSize1.Text & "'?"

        result = (MessageBox.Show(sWarning, "Custom Rack", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
        If result = Windows.Forms.DialogResult.Yes Then
            ' Both the store and the combo box remove the entry by its display text, so the text
            ' must match the item exactly.
            oCustRack.RemoveCustomRack ( cboRackSize1.Text )
            cboRackSize1.Items.Remove ( cboRackSize1.Text )
            ' Resets the selection to the first entry. If the list is now empty this raises, and
            ' the Catch traces it.
            cboRackSize1.SelectedIndex = 0
        End If
        ' Runs on both Yes and No, so the add and remove icons are hidden after any answer.
        picAdd.Visible = False
        picRemove.Visible = False

    Catch ex As Exception
        Trace.TraceError(MethodInfo.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
    End Try

End Sub

Private Sub btnZoomDiscard_Click (  ByVal sender As System.Object,   ByVal e As System.EventArgs ) Handles btnZoomDiscard.Click
    ' Discard differs from Stop only in also setting blcancelZoomExport, and it reports the cancel
    ' in the status bar.
    blcancelZoomExport = True
    blCancelZoom = True
    ShowStatus ( "Cancelling Zoom, discarding results..." )
End Sub

Private Sub btnZoomStop_Click (  ByVal sender As System.Object,   ByVal e As System.EventArgs ) Handles btnZoomStop.Click
    blCancelZoom = True
End Sub

Private Sub btnZoomSkip_Click (  ByVal sender As System.Object,  ByVal e As System.EventArgs) Handles btnZoomSkip.Click
    blSkipZoom = True
End Sub

Private Sub TestToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim blConnect As Boolean

    blConnect = oODBC.ConnectToDB
    ' Shows the Boolean result of ConnectToDB. With Option Strict Off it is converted to the text
    ' "True" or "False".
    MessageBox.Show ( blConnect )


End Sub

End Class
