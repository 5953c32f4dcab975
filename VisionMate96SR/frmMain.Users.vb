#Region " Imports "

Option Strict Off
Imports System
Imports System.IO
Imports System.Diagnostics
Imports Microsoft.VisualBasic
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Web.HttpUtility
Imports System.Reflection
Imports System.ComponentModel
Imports IVMControl
Imports Atalasoft

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Local Variables "

#End Region

    ''' <summary>
    ''' Flattens the two-dimensional results in aRack1 into a one-dimensional array, one column at a
    ''' time, reading each column's rows from last to first. The array is sized from
    ''' oCurrentRack.NumOfCodes, so NumCols times NumRows must fit within it. Any exception,
    ''' including an index outside the array, makes the function return Nothing rather than a partly
    ''' filled array.
    ''' </summary>
    Private Function GetRemoting1DData() As String()
        Try
            Dim sTemp() As String
            Dim sAllData(,) As String
            Dim iCode As Integer
            Dim iMaxCol As Integer
            Dim iMinCol As Integer
            Dim iMaxRow As Integer
            Dim iMinRow As Integer
            Dim iRow, iCol As Int32
            Dim oRack As cRack

            oRack = oCurrentRack
            sAllData = aRack1
            ReDim sTemp(oRack.NumOfCodes - 1)
            iMaxCol = oRack.NumCols - 1
            iMinCol = 0
            iMaxRow = oRack.NumRows - 1
            iMinRow = 0
            iRow = 0
            iCol = 0
            iCode = 0
            For iCol = iMinCol To iMaxCol
                For iRow = iMinRow To iMaxRow
                    ' iCode is never reset between columns, so it runs from 0 to NumCols*NumRows-1
                    ' across both loops. For example, with 2 columns and 3 rows the copy order is
                    ' (0,2),(0,1),(0,0),(1,2),(1,1),(1,0).
                    sTemp(iCode) = sAllData(iCol, iMaxRow - iRow)
                    iCode = iCode + 1
                Next
            Next
            GetRemoting1DData = sTemp
        Catch ex As Exception
            GetRemoting1DData = Nothing
        End Try
    End Function

#Region " Decode Type Menu Event Handlers "

    ''' <summary>
    ''' The toolbar button only ever checks one of the two menu items. The CheckedChanged handlers
    ''' below then uncheck the other item, set the image and label, and set blNeedToUnLoad, so both
    ''' paths end in the same state.
    ''' </summary>
    Private Sub btnDecodeType_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDecodeType.Click

        If mnuSystemDecodeIntensive.Checked Then
            mnuSystemDecodeNormal.Checked = True
            btnDecodeType.ToolTipText = "Normal Decode"
        Else
            btnDecodeType.Image = ImageListBar.Images(1)
            mnuSystemDecodeIntensive.Checked = True
            btnDecodeType.ToolTipText = "Intensive Decode"
        End If
    End Sub

    ''' <summary>
    ''' Each decode handler acts only when its own item becomes checked. It then unchecks the other
    ''' item, whose handler sees Checked = False and does nothing, so the pair cannot call each
    ''' other in a loop.
    ''' </summary>
    Private Sub mnuSystemDecodeNormal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSystemDecodeNormal.CheckedChanged
        If mnuSystemDecodeNormal.Checked Then
            blNeedToUnLoad = True
            mnuSystemDecodeIntensive.Checked = False
            btnDecodeType.Image = ImageListBar.Images(0)
            lblDecodeType.Text = "Decode Type: Normal"
        End If
    End Sub
    ''' <summary>
    ''' Mirror of the Normal handler, using image index 1 and the Intensive label text.
    ''' </summary>
    Private Sub mnuSystemDecodeIntensive_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSystemDecodeIntensive.CheckedChanged
        If mnuSystemDecodeIntensive.Checked Then
            blNeedToUnLoad = True
            mnuSystemDecodeNormal.Checked = False
            btnDecodeType.Image = ImageListBar.Images(1)
            lblDecodeType.Text = "Decode Type: Intensive"
        End If
    End Sub


#End Region


    ''' <summary>
    ''' blSettingScanArea is set before Scan() runs, so it is already True during that scan. It is
    ''' not cleared here.
    ''' </summary>
    Private Sub fSetScanArea_Scan() Handles fSetScanArea.Scan
        Try
            blSettingScanArea = True
            Scan()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The IndexOf checks keep the image control tab from being added twice, or from being removed
    ''' when it is not present.
    ''' </summary>
    Private Sub ImageProToolStripMenuItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImageProToolStripMenuItem.CheckedChanged
        Try
            If ImageProToolStripMenuItem.Checked = True Then
                If Me.tabControl1.TabPages.IndexOf(tabImageControl) = -1 Then
                    Me.tabControl1.TabPages.Add(tabImageControl)
                End If
            Else
                If Me.tabControl1.TabPages.IndexOf(tabImageControl) > -1 Then
                    tabControl1.TabPages.Remove(tabImageControl)
                End If
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString + " Error is: " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Prints the first rack's grid, passing the current text of lblRackID1 along with it.
    ''' </summary>
    Private Sub ToolStripMenuItem2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItem2.Click
        Try
            PrintResults(dgRack1, lblRackID1.Text)
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString + " Error is: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' While the filter graph is running, each tick moves the zoom window along a spiral around
    ''' (iXOrig, iYOrig). The angle dZoomT and the radius iZoomRad step by 0.1 together. They grow
    ''' until the radius reaches iZoomRadMax, then shrink until it falls to 1/iZoomRadMax, then grow
    ''' again.
    ''' </summary>
    Private Sub timWobble_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timWobble.Tick
        Try
            Dim filterGraph As MVSmartControl.IMVSCFilterGraph
            Dim zoomFilter As MVZoom.IMVZoom
            Dim x As Double
            Dim y As Double
            Dim iWid, iHt, iXStart, iYStart As Integer
            filterGraph = CType(mvSmart1.GetOcx(), MVSmartControl.IMVSCFilterGraph)
            zoomFilter = CType(filterGraph.GetFilter("MV Zoom"), MVZoom.IMVZoom)
            If filterGraph.State = MVSmartControl.IMVSCFGState.IMVSCFGS_RUNNING Then

                zoomFilter.GetZoomArea(iXStart, iYStart, iWid, iHt)
                If blZoomExpanding = True Then
                    If iZoomRad >= iZoomRadMax Then
                        blZoomExpanding = False
                    Else
                        dZoomT = dZoomT + 0.1
                        iZoomRad = iZoomRad + 0.1
                    End If
                Else
                    ' The lower turning point is the reciprocal of the maximum. For example, an
                    ' iZoomRadMax of 5 reverses at a radius of 0.2.
                    If iZoomRad <= 1 / iZoomRadMax Then
                        blZoomExpanding = True
                    Else
                        dZoomT = dZoomT - 0.1
                        iZoomRad = iZoomRad - 0.1
                    End If

                End If
                ' Width and height come back unchanged from GetZoomArea, so only the window's
                ' origin moves. For example, with iXOrig 100, a radius of 2 and an angle of 0, x
                ' is 102 and y equals iYOrig.
                x = iXOrig + iZoomRad * Math.Cos(dZoomT)
                y = iYOrig + iZoomRad * Math.Sin(dZoomT)
                zoomFilter.PutZoomArea( _
                    CInt(x), CInt(y), _
                    iWid, _
                    iHt)

                ' Interpolation rotates Linear to Nearest to Bicubic and back to Linear, one step
                ' per tick. Any other mode falls through the Select and is left as it is.
                Select Case zoomFilter.Interpolation
                    Case MVZoom.MVZoomInterpolations.MVZoomInterpLinear

                        zoomFilter.Interpolation = _
                            MVZoom.MVZoomInterpolations.MVZoomInterpNearest
                    Case MVZoom.MVZoomInterpolations.MVZoomInterpNearest
                        zoomFilter.Interpolation = _
                            MVZoom.MVZoomInterpolations.MVZoomInterpBicubic
                    Case MVZoom.MVZoomInterpolations.MVZoomInterpBicubic
                        zoomFilter.Interpolation = _
                            MVZoom.MVZoomInterpolations.MVZoomInterpLinear
                End Select
                ' The references are dropped and a collection is forced on every tick, so the
                ' runtime wrappers for the graph and the filter do not build up between ticks.
                zoomFilter = Nothing
                GC.Collect()

            End If
            filterGraph = Nothing
            GC.Collect()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try

    End Sub
    Private Sub ToolStripMenuItem3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItem3.Click
        TestImage()
    End Sub

    ''' <summary>
    ''' Errors raised during a TWAIN acquisition are reported to the user in a message box instead
    ''' of being thrown.
    ''' </summary>
    Private Sub Acquisition1_AsynchronousException(ByVal sender As System.Object, ByVal e As Atalasoft.Twain.AsynchronousExceptionEventArgs) Handles Acquisition1.AsynchronousException
        MessageBox.Show("Exception:  " & e.Exception.Message)
    End Sub

    ''' <summary>
    ''' Every TWAIN device event is shown to the user as its enum name.
    ''' </summary>
    Private Sub Acquisition1_DeviceEvent(ByVal sender As Object, _
            ByVal e As Atalasoft.Twain.DeviceEventArgs) Handles Acquisition1.DeviceEvent
        MessageBox.Show(e.Event.ToString())
    End Sub

    ''' <summary>
    ''' Switches the watch on sButtonsFolder on or off. When enabling, the folder is created if it
    ''' is missing and OnButtonPressed is attached to Created. timButtons then starts polling every
    ''' 500 ms. Created can fire off the form's thread, so the handler only sets flags and
    ''' timButtons_Tick does the work.
    ''' </summary>
    <System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Private Sub EnableButtons(ByVal EnableButtons As Boolean)
        Try
            ' One watcher serves every call, so disabling stops the one that was enabled.
            Static oFSW As New System.IO.FileSystemWatcher
            Dim dirInfo As System.IO.DirectoryInfo
            If EnableButtons Then
                dirInfo = New DirectoryInfo(sButtonsFolder)
                If Not dirInfo.Exists Then
                    dirInfo.Create()
                End If
                dirInfo = Nothing

                'Add a FileSystemWatcher just to watch for the text files that indicate the button has been pressed 
                oFSW.Path = sButtonsFolder
                ' The notify filter covers name, directory and write changes, but only the Created
                ' event is handled. The *.bmp filter narrows it further to new bitmap files.
                oFSW.NotifyFilter = (System.IO.NotifyFilters.FileName Or System.IO.NotifyFilters.DirectoryName Or System.IO.NotifyFilters.LastWrite Or System.IO.NotifyFilters.LastAccess)
                oFSW.Filter = "*.bmp"

                ' Removing the handler before adding it keeps a single subscription when
                ' EnableButtons(True) is called more than once. RemoveHandler has no effect if the
                ' handler was not attached.
                RemoveHandler oFSW.Created, AddressOf OnButtonPressed
                AddHandler oFSW.Created, AddressOf OnButtonPressed

                oFSW.EnableRaisingEvents = True
                timButtons.Interval = 500
                timButtons.Enabled = True
            Else
                ' Disabling stops the timer first, so no pending flag is acted on after the watch
                ' is turned off.
                timButtons.Enabled = False
                oFSW.EnableRaisingEvents = False
                RemoveHandler oFSW.Created, AddressOf OnButtonPressed
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try
    End Sub


#Region " Buttons Events "

    ''' <summary>
    ''' A new file whose name begins with "Rack" requests a rack scan. A file beginning with "Tube"
    ''' hands its name to oSingleTube and requests a single-tube decode. The match is
    ''' case-sensitive, and other names are ignored.
    ''' </summary>
    Private Sub OnButtonPressed(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
        Try
            If e.Name.StartsWith("Rack") Then
                blButtonsRackStart = True
            ElseIf e.Name.StartsWith("Tube") Then
                oSingleTube.ImageFileName = e.Name
                blButtonsTubeStart = True
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each flag is cleared before its work starts, so a file created during a long scan sets the
    ''' flag again for a later tick.
    ''' </summary>
    Private Sub timButtons_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timButtons.Tick
        Dim res As Boolean

        If blButtonsRackStart Then
            blButtonsRackStart = False

            ShowStatus("Starting Scan")
            ' Scan() runs only if GetRackID returns True. The bitmap files are deleted either way.
            res = GetRackID()
            If res Then Scan()

            Dim dirInfo As DirectoryInfo
            Dim oFiles As FileInfo()

            ' Every .bmp in the folder is deleted, including files for other requests that arrived
            ' in the meantime. Each delete has its own Try, so one locked file does not stop the
            ' rest.
            dirInfo = New DirectoryInfo(sButtonsFolder)
            oFiles = dirInfo.GetFiles("*.bmp")
            For Each oFile As FileInfo In oFiles
                Try
                    oFile.Delete()
                Catch ex As Exception

                End Try

            Next
            dirInfo = Nothing
            oFiles = Nothing
            GC.Collect()
        End If

        ' DecodeImage works with the ImageFileName that OnButtonPressed stored. The folder is then
        ' cleared the same way as for a rack.
        If blButtonsTubeStart Then
            blButtonsTubeStart = False
            oSingleTube.DecodeImage()
            Dim dirInfo As DirectoryInfo
            Dim oFiles As FileInfo()

            dirInfo = New DirectoryInfo(sButtonsFolder)
            oFiles = dirInfo.GetFiles("*.bmp")
            For Each oFile As FileInfo In oFiles
                Try
                    oFile.Delete()
                Catch ex As Exception

                End Try

            Next
            dirInfo = Nothing
            oFiles = Nothing

        End If

    End Sub
#End Region

    ''' <summary>
    ''' GotCode may be raised off the form's thread, which is why ShowSingleTube handles the
    ''' marshalling itself.
    ''' </summary>
    Private Sub oSingleTube_GotCode() Handles oSingleTube.GotCode
        ShowSingleTube()
    End Sub

    ''' <summary>
    ''' When called from another thread, the method re-invokes itself through Invoke, so the Else
    ''' branch always runs on the form's thread. The result window is created again if it was never
    ''' made or has been closed and disposed. Otherwise it is reused, so repeated codes update one
    ''' window.
    ''' </summary>
    Private Sub ShowSingleTube()
        Try
            If Me.InvokeRequired Then
                Dim d As New MethodInvoker(AddressOf ShowSingleTube)
                Me.Invoke(d)
            Else
                If fSingleTube Is Nothing Then
                    fSingleTube = New frmSingleTube
                ElseIf fSingleTube.IsDisposed Then
                    fSingleTube = New frmSingleTube
                End If

                fSingleTube.lblCode.Text = oSingleTube.TubeCode
                fSingleTube.Show()
                ' TopMost is set after Show, which keeps the code window above the main form.
                ' Beep() gives an audible signal for each code.
                fSingleTube.TopMost = True
                Beep()

            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' The add and remove pictures follow the menu strip's visibility, which HideNormalInterface
    ''' switches.
    ''' </summary>
    Private Sub cboRackSize1_TextUpdate(ByVal sender As Object, _
            ByVal e As EventArgs) Handles cboRackSize1.TextUpdate
        picAdd.Visible = MenuStrip1.Visible
        picRemove.Visible = MenuStrip1.Visible
    End Sub


#Region " User/Password Management "

    ''' <summary>
    ''' Fills ListView1 from cUserXML with five columns: first name, last name, user name, level and
    ''' password. Rows are built by index across five parallel arrays, so every array must be at
    ''' least as long as FirstNames. If ReadUsers fails, a single default administrator row is shown
    ''' instead.
    ''' </summary>
    Private Sub GetUsers()
        Try
            Dim res As Boolean

            Dim lv As ListViewItem
            Dim items() As String

            ' Clearing first stops rows from doubling up, because this runs each time the Users
            ' tab is added.
            ListView1.Items.Clear()
            Dim oUsers As New cUserXML
            Dim i As Integer
            res = oUsers.ReadUsers()
            If Not res Then
                ReDim items(4)
                items(0) = "VisionMate"
                items(1) = "Admin"
                items(2) = "Admin"
                items(3) = "True"
                items(4) = "Brimerel"
                lv = New ListViewItem(items)
                ListView1.Items.Add(lv)
            Else
                For i = 0 To oUsers.FirstNames.GetUpperBound(0)
                    ReDim items(4)
                    items(0) = oUsers.FirstNames(i)
                    items(1) = oUsers.LastNames(i)
                    items(2) = oUsers.UserNames(i)
                    items(3) = oUsers.UserLevels(i)
                    items(4) = oUsers.Passwords(i)
                    lv = New ListViewItem(items)
                    ListView1.Items.Add(lv)
                Next
            End If
            oUsers = Nothing
            GC.Collect()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' Copies each row's five sub-items into parallel arrays at the row's Index, then writes them
    ''' through WriteUsers. The column order must match GetUsers.
    ''' </summary>
    Private Sub SaveUsers()
        Try

            Dim oUsers As New cUserXML

            Dim idx As Integer
            idx = ListView1.Items.Count
            ' In VB the value in the declaration is the upper bound. With 3 users, each array
            ' therefore has 4 slots, and index 3 is still Nothing when WriteUsers runs.
            Dim firsts(idx) As String
            Dim lasts(idx) As String
            Dim usernames(idx) As String
            Dim levels(idx) As String
            Dim passwords(idx) As String

            Dim lvi As ListViewItem
            Dim Index As Integer
            For Each lvi In ListView1.Items
                Index = lvi.Index
                firsts(Index) = lvi.SubItems(0).Text
                lasts(Index) = lvi.SubItems(1).Text
                usernames(Index) = lvi.SubItems(2).Text
                levels(Index) = lvi.SubItems(3).Text
                passwords(Index) = lvi.SubItems(4).Text
            Next

            With oUsers
                .FirstNames = firsts
                .LastNames = lasts
                .UserNames = usernames
                .UserLevels = levels
                .Passwords = passwords
                .WriteUsers()

            End With




        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' An empty user name is rejected. If the user name already exists, the user is asked whether
    ''' to update it. Yes replaces that row in place, and No leaves the list untouched.
    ''' </summary>
    Private Sub btnAddAsNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddAsNew.Click
        Try
            If txtUserName.Text = String.Empty Then
                MessageBox.Show("User Name cannot be empty")
                Return
            End If
            Dim lvi As ListViewItem
            Dim iIndex As Integer = -1
            For Each lvi In ListView1.Items
                If lvi.SubItems(2).Text = txtUserName.Text Then
                    Dim res As DialogResult
                    res = MessageBox.Show("The Username [" & txtUserName.Text & " ] already exists" &
                            vbCrLf & "Do want to update this user instead?", "Add New User",
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If res = DialogResult.No Then
                        Return

                    End If
                    iIndex = lvi.Index
                    Exit For
                End If
            Next

            Dim item(4) As String
            item(0) = Trim(txtFirstName.Text)
            item(1) = Trim(txtLastName.Text)
            item(2) = Trim(txtUserName.Text)
            ' Under Option Strict Off, the Boolean becomes "True" or "False". The selection
            ' handler converts that text back into the check box.
            item(3) = Trim(chkAdmin.Checked)
            item(4) = Trim(txtPassword.Text)
            Dim newitem As New ListViewItem(item)
            If iIndex = -1 Then
                ListView1.Items.Add(newitem)
            Else
                ' Replacing the item at its index keeps the row order, so SaveUsers writes the
                ' user back in the same position.
                ListView1.Items(iIndex) = newitem
            End If

            ' The fields are cleared so the next entry starts empty.
            txtFirstName.Text = String.Empty
            txtLastName.Text = String.Empty
            txtUserName.Text = String.Empty
            txtPassword.Text = String.Empty
            chkAdmin.Checked = False
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Only selections, not deselections, copy the row into the edit fields and store it in
    ''' lvSelected. btnUpdate_Click and mnuUsers_Opening both work from that stored row.
    ''' </summary>
    Private Sub ListView1_ItemSelectionChanged(ByVal sender As Object, ByVal e As ListViewItemSelectionChangedEventArgs) Handles ListView1.ItemSelectionChanged
        Try
            If e.IsSelected Then
                lvSelected = e.Item
                Console.WriteLine("SElected index: " & lvSelected.Index)
                btnUpdate.Enabled = True
                txtFirstName.Text = lvSelected.SubItems(0).Text
                txtLastName.Text = lvSelected.SubItems(1).Text
                txtUserName.Text = lvSelected.SubItems(2).Text
                ' This relies on late conversion of "True" or "False" to a Boolean. Any other
                ' level text throws, and the error is traced by the Catch below.
                chkAdmin.Checked = lvSelected.SubItems(3).Text
                txtPassword.Text = lvSelected.SubItems(4).Text

            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try


    End Sub


    Private Sub ListView1_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListView1.MouseClick

        ' Only the right button opens the context menu, at the point where the list was clicked.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip1.Show(ListView1, e.Location)
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, the selected row is replaced with the edited values. Selecting the new
    ''' item raises ItemSelectionChanged, which points lvSelected at the replacement and reloads the
    ''' fields. If nothing was ever selected, lvSelected is Nothing, and the exception is traced.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdate.Click
        Dim res As DialogResult
        Try
            If txtUserName.Text = String.Empty Then
                MessageBox.Show("User Name cannot be empty")
                Return
            End If
            res = MessageBox.Show("Update the selected user [ " &
            lvSelected.SubItems(0).Text & " " & lvSelected.SubItems(1).Text & "] ?", "Update User",
            MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If res = DialogResult.No Then
                Return
            End If
            Dim item(4) As String
            item(0) = Trim(txtFirstName.Text)
            item(1) = Trim(txtLastName.Text)
            item(2) = Trim(txtUserName.Text)
            item(3) = Trim(chkAdmin.Checked)
            item(4) = Trim(txtPassword.Text)
            Dim newitem As New ListViewItem(item)
            ListView1.Items(lvSelected.Index) = newitem
            newitem.Selected = True
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try


    End Sub

    Private Sub mnuUsers_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles mnuUsers.Opening
        Dim res As DialogResult
        ' No user is selected, or the selected one was removed already.
        If lvSelected Is Nothing OrElse lvSelected.ListView Is Nothing Then Return
        res = MessageBox.Show("Remove user " & lvSelected.SubItems(0).Text & " " & lvSelected.SubItems(1).Text,
        "Remove User", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If res = DialogResult.Yes Then
            ' Remove detaches the item, so its ListView becomes Nothing. If the list is now empty,
            ' lvSelected keeps pointing at the removed item, and the guard above returns on the
            ' next opening.
            ListView1.Items(lvSelected.Index).Remove()
            If ListView1.Items.Count > 0 Then
                ' Selecting the first remaining row moves lvSelected to an item still in the list.
                ListView1.Items(0).Selected = True

            End If
        End If
    End Sub

    ''' <summary>
    ''' Additions, updates and removals exist only in ListView1 until this writes them out.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        SaveUsers()
    End Sub

    ''' <summary>
    ''' Each time the tab is added, the list is reloaded from storage, so unsaved edits from an
    ''' earlier showing are lost. Unchecking the item only removes the tab.
    ''' </summary>
    Private Sub mnuShowUsers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowUsers.CheckedChanged
        Try
            If mnuShowUsers.Checked = True Then
                If Me.tabControl1.TabPages.IndexOf(tabUsers) = -1 Then
                    Me.tabControl1.TabPages.Add(tabUsers)
                    Dim oUserXML As New cUserXML
                    GetUsers()
                    Me.tabControl1.SelectedTab = tabUsers
                End If
            Else
                If Me.tabControl1.TabPages.IndexOf(tabUsers) > -1 Then
                    tabControl1.TabPages.Remove(tabUsers)
                End If
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString + " Error is: " + ex.Message)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' After the user confirms, the login form's events are wired up, the tabs are hidden according
    ''' to the menu strip's visibility, and the login form is shown modally.
    ''' </summary>
    Private Sub btnLogOut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogOut.Click
        Dim res As DialogResult
        Try
            res = MessageBox.Show("Logout?", Application.ProductName,
            MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If res = DialogResult.Yes Then
                Dim fLogin As New frmLogin
                AddHandler fLogin.Login, AddressOf UserLoggedIn
                AddHandler fLogin.LoginCancelled, AddressOf LoginCancelled

                HideTabs(MenuStrip1.Visible)
                fLogin.ShowDialog()
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' explicitly here.
                fLogin.Dispose()

            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString + " Error is: " + ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Hide = True hides the menu strip. Other handlers then read MenuStrip1.Visible to decide what
    ''' to show.
    ''' </summary>
    Private Sub HideNormalInterface(ByVal Hide As Boolean)
        Try
            MenuStrip1.Visible = Not (Hide)
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString + " Error is: " + ex.Message)
        End Try
    End Sub

#Region " Excel Types-Handlers "

    ''' <summary>
    ''' The Cols and Rows buttons stay mutually exclusive. Checking Cols sets Rows to False. The
    ''' Rows handler then sets Cols to True, which is no change, and skips drawing. Control returns
    ''' here and the table is drawn once. Errors are ignored.
    ''' </summary>
    Private Sub btnTableCols_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles btnTableCols.CheckStateChanged
        Try
            btnTableRows.Checked = Not (btnTableCols.Checked)
            If btnTableCols.Checked Then ShowTableResults(txtResults1, oResults1.GetRack, oCurrentRack)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the Cols handler, so whichever button ends up checked draws the table once.
    ''' </summary>
    Private Sub btnTableRows_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles btnTableRows.CheckStateChanged
        Try
            btnTableCols.Checked = Not (btnTableRows.Checked)
            If btnTableRows.Checked Then ShowTableResults(txtResults1, oResults1.GetRack, oCurrentRack)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Selects all the text before copying it. Clipboard.SetText throws on an empty string, so an
    ''' empty table copies nothing, and the error is swallowed.
    ''' </summary>
    Private Sub btnTableCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTableCopy.Click
        Try
            txtResults1.Select(0, txtResults1.Text.Length)
            Clipboard.SetText(txtResults1.SelectedText)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies the current selection, then deletes it. With nothing selected, SetText throws before
    ''' the delete, so the text is left as it was.
    ''' </summary>
    Private Sub btnTableCut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTableCut.Click
        Try
            Clipboard.SetText(txtResults1.SelectedText)
            txtResults1.SelectedText = ""
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' InStr is 1-based and, with CompareMethod.Text, ignores case. A match at position 5 becomes
    ''' SelectionStart 4. The search always starts from the beginning, so clicking again finds the
    ''' same first match.
    ''' </summary>
    Private Sub btnTableSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTableSearch.Click
        Try
            ' Focus is set first so the highlighted match is visible in the box.
            txtResults1.Focus()
            Dim lPos As Long
            Dim sSearch As String
            sSearch = txtTableSearch.Text
            If sSearch = "" Then Return
            lPos = InStr(1, txtResults1.Text, sSearch, CompareMethod.Text)
            If lPos > 0 Then
                txtResults1.SelectionStart = lPos - 1
                txtResults1.SelectionLength = Len(sSearch)
                txtResults1.ScrollToCaret()
            Else
                MsgBox("Search text was not found.", MsgBoxStyle.Exclamation)
            End If

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog suggests the rack ID as the file name, in the user's documents folder. Cancelling
    ''' returns before any file is opened.
    ''' </summary>
    Private Sub btnTableSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTableSave.Click

        Dim file As StreamWriter
        Dim oSave As SaveFileDialog
        Try
            oSave = New SaveFileDialog
            With oSave
                .DefaultExt = "*.txt"
                .FileName = lblRackID1.Text
                .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                .OverwritePrompt = True
                .RestoreDirectory = True
                .Filter = "Text Files (*.txt)|*.txt"
                .Title = "Save Rack Table"
                Dim res As DialogResult
                res = .ShowDialog
                If res <> Windows.Forms.DialogResult.OK Then Return
            End With
            ' Passing False overwrites an existing file rather than appending to it. The dialog
            ' has already asked the user before overwriting.
            file = New StreamWriter(oSave.FileName, False)
            file.Write(txtResults1.Text)
            file.Flush()
            file.Close()
            file = Nothing
            GC.Collect()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The results are staged in the form-level sPrint, with each tab replaced by two spaces,
    ''' before Print() starts the job.
    ''' </summary>
    Private Sub btnTablePrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTablePrint.Click
        Try

            sPrint = txtResults1.Text
            sPrint = sPrint.Replace(Chr(9), "  ")

            PrintDocument1.Print()

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString + " Error is: " + ex.ToString)
        End Try


    End Sub


#End Region

End Class
