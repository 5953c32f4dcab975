' Handles events from the embedded video control and turns decoded rack results into on-screen
' views. When a filter output pin connects, it calls GetBitmapVB on the file-source filter, or
' sets the zoom filter to the central 90 percent of the picture. When video starts, it arms the
' linear and wobble timers and enables the decoder with the shared oCallback object.
' ShowGridResults and ShowTableResults render a string array indexed (column, row) into a grid or
' a text box, and the grid path also marks oStatus as complete. GetRackID decides how the rack ID
' is obtained before Scan runs, and SaveProperties and GetProperties store an object's public
' properties through CSettings using reflection.
Imports System.Runtime.InteropServices
Imports System.Net.Sockets
Imports System.IO
Imports System.IO.Ports
Imports System.Management
Imports System.Data.Odbc
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices.Marshal
Imports System.ComponentModel
Imports System.Reflection

Imports GemBox.Spreadsheet

Imports Atalasoft.Twain

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The event is raised with the label of the filter whose pin connected. Only the "FileSource"
    ''' and "MV Zoom" labels are acted on, and any other label passes through untouched.
    ''' </summary>
    Private Sub mvSmart1_OnOutputPinConnectedVB(ByVal sender As Object, ByVal e As AxMVSmartControl._IMVSmartControlEvents_OnOutputPinConnectedVBEvent) Handles mvSmart1.OnOutputPinConnectedVB
        ' The SmartCamera/FrameGrabber output pin is connected when the 
        ' Smart Live Video Preview or Record graph is connecting to the 
        ' camera/frame grabber capture driver on the system.
        Try
            ' GetBitmapVB is called on the file source with sWidthR1 as one of its arguments. The
            ' byte buffer, bits-per-pixel and length are locals, so they are dropped when this
            ' block ends.
            If e.filterLabel = "FileSource" Then
                Dim FilterGraph As MVSmartControl.IMVSCFilterGraph = mvSmart1.GetOcx()
                Dim FileSource As MVImageFileSource.IMVImageFileSource2 = CType(FilterGraph.GetFilter("FileSource"), MVImageFileSource.IMVImageFileSource2)
                Dim iBPP As Integer
                Dim iPitch As Integer
                Dim iImageBufLen As Integer

                Dim bit() As Byte = Nothing
                FileSource.GetBitmapVB(bit, sWidthR1, iBPP, iImageBufLen)

                ' Dropping the references and calling GC.Collect lets the runtime wrappers for the
                ' graph and filter be collected now. The same pattern follows each GetOcx use in
                ' this file.
                FileSource = Nothing
                FilterGraph = Nothing
                GC.Collect()
            End If

            If e.filterLabel = "MV Zoom" Then
                ' Zoom filter is created/added to the graph.
                ' Set zoom area and interpolation delivery mode.
                Dim FilterGraph As MVSmartControl.IMVSCFilterGraph2 = mvSmart1.GetOcx()
                Dim Zoom As MVZoom.IMVZoom = CType(FilterGraph.GetFilter("MV Zoom"), MVZoom.IMVZoom)
                Dim dPicHeight As Single
                Dim dPicWidth As Single
                Dim dZoomY As Single
                Dim dZoomX As Single
                ' The current zoom area is read only for its picture width and height, because the
                ' X and Y it returns are replaced below.
                Zoom.GetZoomArea(dZoomX, dZoomY, dPicWidth, dPicHeight)
                Dim iZoomX As Single
                Dim iZoomY As Single
                ' The area is inset 5 percent on each side and keeps 90 percent of each dimension.
                ' For a 640 by 480 picture the origin becomes (32, 24) and the area 576 by 432, so
                ' 32 + 576 + 32 = 640.
                iZoomX = dPicWidth * 0.05
                iZoomY = dPicHeight * 0.05
                Zoom.PutZoomArea(iZoomX, iZoomY, dPicWidth * 0.9, dPicHeight * 0.9)
                ' The form fields iXOrig, iYOrig, iWidthOrig and iHeightOrig receive exactly the
                ' rectangle just passed to PutZoomArea.
                iXOrig = iZoomX
                iYOrig = iZoomY
                iWidthOrig = dPicWidth * 0.9
                iHeightOrig = dPicHeight * 0.9

                Zoom.Interpolation = MVZoom.mvInterpolationType.mvInterpolationLanczos

                Zoom = Nothing
                FilterGraph = Nothing
                GC.Collect()
            End If
        Catch ex As Exception
            ' Errors are only traced with the method signature and never rethrown, so the
            ' control's event returns normally even when filter setup fails.
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub

    Private Sub mvSmart1_OnVideoWindowKey(ByVal sender As Object, ByVal e As AxMVSmartControl._IMVSmartControlEvents_OnVideoWindowKeyEvent) Handles mvSmart1.OnVideoWindowKey

    End Sub
    ''' <summary>
    ''' The two separate Try blocks mean a failure while setting up the zoom and timers does not
    ''' stop the decoder from being enabled.
    ''' </summary>
    Private Sub mvSmart1_Started(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvSmart1.Started
        Try
            Trace.TraceInformation(Now.ToLongTimeString & " Video Started")

            mvSmart1.BringToFront()
            ' While blFindingRack is set, maximising and both timers are skipped, but the decoder
            ' block below still runs.
            If Not blFindingRack Then
                If blZooming Then
                    ' blZooming is flipped by the full-screen button and the matching menu item,
                    ' so the display is maximised only when one of them has turned it on.
                    ShowMax(True)
                End If

                If oImageControl.UseFilterEvents Then

                    timLinear.Interval = 10
                    timLinear.Enabled = True
                End If

                If oImageControl.UseWobble Then
                    ' The wobble state is reset before its timer is enabled: iState to 0, dZoomT
                    ' to -1 and iZoomRad to 0. Each video start therefore begins the wobble from
                    ' the same point.
                    iState = 0
                    timWobble.Interval = 10
                    dZoomT = -1
                    iZoomRad = 0
                    timWobble.Enabled = True
                End If
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

        '''''' VISIONMATE ENABLE DECODER ''''''
        'Start the decoder with the required symbol types enabled
        'Set the call back interface
        Try
            Trace.TraceInformation(Now.ToLongTimeString & " Enabling Decoder")
            Dim FilterGraph As MVSmartControl.IMVSCFilterGraph = mvSmart1.GetOcx()
            Dim Decoder As SteribarDecoder.CSteribarDecoder = CType(FilterGraph.GetFilter("Decoder"), SteribarDecoder.CSteribarDecoder)
            With Decoder
                ' Symbol36F is disabled and then enabled again, and the other three types are
                ' disabled. Of the four types named here, only Symbol36F ends up enabled.
                .Enable(SteribarDecoder.SymbolType.Symbol36F, False)
                .Enable(SteribarDecoder.SymbolType.Symbol36F, True)
                .Enable(SteribarDecoder.SymbolType.Symbol48F, False)
                .Enable(SteribarDecoder.SymbolType.SymbolDataMatrix, False)
                .Enable(SteribarDecoder.SymbolType.SymbolQRCode, False)

                Dim blByTube As Boolean = False
                ' Rack-size index 3 turns on per-tube mode for the callback. Any other index,
                ' including -1 when nothing is selected, leaves it False.
                If cboRackSize1.SelectedIndex = 3 Then blByTube = True

                ' The callback gets its mode before SetInterface hands it to the decoder.
                oCallback.Initialise(blByTube)
                .SetInterface(oCallback)
            End With
            Decoder = Nothing
            FilterGraph = Nothing
            GC.Collect()
            Trace.TraceInformation(Now.ToLongTimeString & " Decoder Enabled")

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' When video stops outside rack finding, the control is taken out of full-screen mode.
    ''' </summary>
    Private Sub mvSmart1_Stopped(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvSmart1.Stopped
        Try
            Trace.TraceInformation(Now.ToLongTimeString & " Video Stopped")
            ' IMVSCFullScreen interface is used to set the MV Live as full screen
            If Not blFindingRack Then
                Dim objIMVS As MVSmartControl.IMVSCFullScreen = mvSmart1.GetOcx()
                ' GetOcx is cast to the full-screen interface, and the Nothing check skips the
                ' assignment when the control returns no object.
                If Not objIMVS Is Nothing Then
                    objIMVS.FullScreen = False
                End If
                objIMVS = Nothing
                GC.Collect()
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' aRack is indexed (column, row), and the grid size comes from oRackType rather than from the
    ''' array bounds. ShowStatus runs first, so "Finished" shows even if filling the grid fails.
    ''' </summary>
    Public Sub ShowGridResults(ByVal dg As System.Windows.Forms.DataGridView, ByVal aRack(,) As String, ByRef oRackType As cRack, Optional ByVal aRackMean(,) As Double = Nothing)
        Try
            ShowStatus("Finished")
            ' Layout is suspended while every row, column and cell style is rebuilt, and it
            ' resumes only after all cells are filled.
            dg.SuspendLayout()
            Dim iCols As Integer = oRackType.NumCols
            Dim iRows As Integer = oRackType.NumRows
            ' Rows and columns are cleared before the counts are set, so cells and colours from
            ' the previous rack do not carry over.
            dg.Rows.Clear()
            dg.Columns.Clear()
            With dg
                .ColumnCount = iCols
                .RowCount = iRows
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToOrderColumns = False
                .AllowUserToResizeColumns = True
                .AllowUserToResizeRows = True
                .ReadOnly = True
                .ShowEditingIcon = False

                ' set height of rows according to the display size
                If .Rows.Count >= 1 Then
                    Dim screenSize As Drawing.Size = dg.ClientSize
                    Dim r As DataGridViewRow
                    For Each r In .Rows
                        ' The row height divides the client height left under the headers by the
                        ' row count plus 0.05. Example: client 400, header 23, 8 rows gives 377 /
                        ' 8.05 = 46.8, stored as 47, and 8 × 47 = 376 stays within 377.
                        r.Height = (screenSize.Height - dg.ColumnHeadersHeight) / (.Rows.Count + 0.05)
                    Next
                    r = Nothing
                End If

            End With

            Dim col As Integer = 0
            Dim row As Integer = 0

            ' set the header columns
            For col = 0 To iCols - 1
                ' Column headers are numbered from 1, so column index 0 shows "1". Sorting is
                ' turned off so the order always matches rack positions.
                dg.Columns(col).HeaderText = CStr(col + 1)
                dg.Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            ' set the header rows
            For row = 0 To iRows - 1
                ' Row headers are letters counted up from "A" (code 65), so row index 7 shows "H".
                dg.Rows(row).HeaderCell.Value = CType(Chr(65 + row), String)
            Next

            Dim sResult As String
            For col = 0 To iCols - 1
                For row = 0 To iRows - 1
                    ' Update the data
                    sResult = aRack(col, row)

                    dg.Rows(row).Cells(col).Value = sResult
                    ' Each cell starts green and the checks below may override it. They run in
                    ' this order, so the last match wins: if txtNoRead and txtNoTube hold the same
                    ' text the cell is red, and "Empty" turns the cell grey even if it matches
                    ' either text box.
                    dg.Rows(row).Cells(col).Style.BackColor = Color.LightGreen

                    If sResult = txtNoRead.Text Then
                        dg.Rows(row).Cells(col).Style.BackColor = Color.Orange
                    End If
                    If sResult = txtNoTube.Text Then
                        dg.Rows(row).Cells(col).Style.BackColor = Color.Red
                    End If
                    If sResult = "Empty" Then
                        dg.Rows(row).Cells(col).Style.BackColor = Color.Gray
                        dg.Rows(row).Cells(col).Style.ForeColor = Color.Gray
                        ' An empty position gets grey text on a grey background, which hides its
                        ' value, and the cell is deselected.
                        dg.Rows(row).Cells(col).Selected = False
                    End If
                Next
            Next

            dg.ResumeLayout()

            'add to table
            With oStatus
                ' The status flags are set only after the grid is filled without an exception.
                ' They mark the scan complete and initialised, not scanning, and with data neither
                ' ready nor sent.
                .isComplete = True
                .isInitialised = True
                .isScanning = False
                .DataReady = False
                .DataSent = False
            End With


        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub


#Region "Results Tables"
    ''' <summary>
    ''' One tab-separated line is written per rack position under a header line. btnTableCols
    ''' chooses column-major or row-major order.
    ''' </summary>
    Public Sub ShowTableResults(ByVal tResults As System.Windows.Forms.TextBox, ByVal aRack(,) As String, ByRef oRackType As cRack)
        Try
            tResults.SuspendLayout()
            tResults.Clear()
            Dim MaxCols As Integer = oRackType.NumCols - 1
            Dim MaxRows As Integer = oRackType.NumRows - 1
            Dim iCol As Integer = 0
            Dim iRow As Integer = 0
            Dim sOutText As String = String.Empty
            Dim sColumn As String
            Dim sRow As String
            ' When checked, columns form the outer loop, so all rows of column 1 come before
            ' column 2.
            If btnTableCols.Checked Then
                tResults.Text = vbNewLine & "Column" & vbTab & "Row" & vbTab & "Code" & vbNewLine
                For iCol = 0 To MaxCols
                    ' get the column number first, two digits so 01,02, etc
                    For iRow = 0 To MaxRows
                        ' The column number is padded to two digits, so column 3 becomes "03" and
                        ' column 12 stays "12".
                        sColumn = (iCol + 1).ToString
                        If sColumn.Length = 1 Then sColumn = "0" & sColumn
                        ' For column 3, row B, the line reads "03", tab, "B", tab, then the code.
                        sOutText = sColumn & vbTab & Chr(65 + iRow).ToString  ' first letter
                        sOutText = sOutText & vbTab & aRack(iCol, iRow) & vbNewLine
                        ' The whole Text is reassigned for every cell, so the box holds the
                        ' growing output after each position.
                        tResults.Text = tResults.Text & sOutText
                    Next
                Next
            Else
                tResults.Text = vbNewLine & "Row" & vbTab & "Column" & vbTab & "Code" & vbNewLine
                For iRow = 0 To MaxRows
                    For iCol = 0 To MaxCols
                        sOutText = String.Empty
                        ' get the column number first, two digits so 01,02, etc
                        sRow = (iCol + 1).ToString
                        If sRow.Length = 1 Then sRow = "0" & sRow
                        sOutText = Chr(65 + iRow).ToString & vbTab     ' first letter
                        sOutText = sOutText & sRow
                        sOutText = sOutText & vbTab & aRack(iCol, iRow) & vbNewLine
                        tResults.Text = tResults.Text & sOutText
                    Next
                Next
            End If
            tResults.ResumeLayout()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The rack ID label drives the tab caption, oCurrentRack.RackID and oTCPSettings.RackID
    ''' together. An empty label is shown and stored as "Rack 1".
    ''' </summary>
    Private Sub lblRackID1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblRackID1.TextChanged
        Try
            Dim sNewName As String
            Dim imark As String = "]"
            sNewName = lblRackID1.Text
            If lblRackID1.Text.Length = 0 Then sNewName = "Rack 1"
            TabRack1.Text = sNewName
            oCurrentRack.RackID = sNewName
            oTCPSettings.RackID = sNewName
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)

        End Try
    End Sub

    Private Sub btnFullScreenDecoding_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFullScreenDecoding.Click
        Try
            ' The full-screen flag is flipped, image 3 is shown for on and image 2 for off, and
            ' the menu check mark is kept in step.
            blZooming = Not blZooming
            If blZooming Then
                btnFullScreenDecoding.Image = ImageListBar.Images(3)
                ' Setting Checked from code does not raise the menu item's Click, so
                ' mnuSystemMax_Click does not flip blZooming a second time.
                mnuSystemMax.Checked = True
            Else
                btnFullScreenDecoding.Image = ImageListBar.Images(2)
                mnuSystemMax.Checked = False
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)

        End Try
    End Sub
#Region "Scangun"

    ''' <summary>
    ''' The discard, skip and stop buttons are shown or hidden together, and btnScan is re-enabled
    ''' either way. DoEvents lets the toolbar repaint before the caller continues.
    ''' </summary>
    Private Sub ChangeScanIcon(ByVal blShowCancel As Boolean)
        Try
            btnZoomDiscard.Visible = blShowCancel
            btnZoomSkip.Visible = blShowCancel
            btnZoomStop.Visible = blShowCancel
            btnScan.Enabled = True
            Application.DoEvents()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)

        End Try
    End Sub
    Private Sub btnScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScan.Click
        Try
            ' The tooltip text serves as the scan state: a click starts a scan only while it reads
            ' "Start Scan", and any other text makes the click do nothing.
            If btnScan.ToolTipText = "Start Scan" Then
                ' A False result, from a cancelled dialog, an error or no ID mode being checked,
                ' means no scan is started.
                Dim bGotID As Boolean = GetRackID()

                If bGotID Then
                    Scan()
                End If
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)

        End Try
    End Sub
    Private Sub btnShutDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShutDown.Click
        Try
            Dim mb As DialogResult = MessageBox.Show("Shutdown?", Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If mb = Windows.Forms.DialogResult.Yes Then
                Application.Exit()
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            ' The application exits even when showing the confirmation box throws.
            Application.Exit()
        End Try
    End Sub
#End Region



#Region "Rack ID"

    ''' <summary>
    ''' The ID modes are tested in a fixed order and the first checked one returns. If none is
    ''' checked the function reaches its end and returns False, the Boolean default.
    ''' </summary>
    Private Function GetRackID() As Boolean
        Try
            ' Clearing the label raises lblRackID1_TextChanged, which sets "Rack 1" everywhere. In
            ' the After and TCP/IP modes that value is what remains once this function returns.
            lblRackID1.Text = String.Empty
            If mnuRackIDDate.Checked Then
                Dim sID As String = String.Empty
                ' generate the ID
                sID = Now.ToString("yyyyMMdd-HHmmss")
                lblRackID1.Text = sID
                oCurrentRack.RackID = sID
                Return True
            End If

            If mnuRackIDBefore.Checked Then
                ' show dialog to ask for ID
                ' dialog is modeless but waits for a barcode tag "|START|" before continuing 
                Dim frm = New frmRackID
                Dim Caption As String = "Brimerel Rack"
                Dim mb As DialogResult = frm.ShowDialog(Me, Caption, True)
                ' Cancel returns False so the caller does not scan. The dialog is closed and
                ' dropped either way.
                If mb = Windows.Forms.DialogResult.Cancel Then
                    frm.Close()
                    frm = Nothing
                    GC.Collect()
                    Return False
                End If

                ' RackID is read from the dialog before Close is called.
                Dim sID As String = frm.RackID
                lblRackID1.Text = sID
                oCurrentRack.RackID = sID
                frm.Close()
                frm = Nothing
                GC.Collect()
                Application.DoEvents()
                Return True

            End If


            ' The ID is deferred: blAskForRackID is set and True is returned, so the scan starts
            ' with the label still cleared.
            If mnuRackIDAfter.Checked Then
                ' display dialog to ask for ID, defaulted to time
                ' at this stage, get the time at which the button is pressed
                ' when the dialog appears, after decoding, the presented default ID is this time
                ' dialog is modeless so a ShowDialog response is not received

                blAskForRackID = True
                Return True
            End If

            ' Fixed mode copies the configured text as it is, even when it is empty.
            If mnuRackIDFixed.Checked Then
                lblRackID1.Text = txtRackIDFixed.Text
                oCurrentRack.RackID = txtRackIDFixed.Text
                Return True
            End If

            If mnuRackIDTCPIP.Checked Then
                ' the ID is supplied by the connected application

                Return True
            End If

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Save Properties"

    ''' <summary>
    ''' The settings name defaults to the type name without its first character, so a type named
    ''' cRack becomes "Rack". Each readable public property is saved through CSettings under that
    ''' name, which is used for both the section and the file.
    ''' </summary>
    Private Sub SaveProperties(ByVal ob As Object, Optional ByVal sOptFilename As String = Nothing)
        Try
            Dim sFolder As String
            If sOptFilename IsNot Nothing Then
                sFolder = sOptFilename
            Else
                sFolder = ob.GetType.Name
                sFolder = sFolder.Substring(1, sFolder.Length - 1)
            End If

            ' Reflection returns every public property, and each value is passed to SaveSetting as
            ' an Object.
            Dim listOfProperties() As System.Reflection.PropertyInfo = ob.GetType().GetProperties()
            Dim pi As System.Reflection.PropertyInfo
            Dim settings As New CSettings(True)
            For Each pi In listOfProperties
                Dim Value As String = ""
                If pi.CanRead Then
                    settings.SaveSetting(sFolder, sFolder, pi.Name, ob.GetType.GetProperty(pi.Name).GetValue(ob, Nothing))
                End If
            Next
            settings = Nothing
            pi = Nothing
            listOfProperties = Nothing
            GC.Collect()

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)

        End Try
    End Sub

#End Region

#Region "Get Properties"

    ''' <summary>
    ''' Returns False without changing the object when the matching .xml file is missing from
    ''' sConfigFolder. Otherwise it loads String, Int32, Boolean, Double and Single properties and
    ''' leaves properties of every other type untouched.
    ''' </summary>
    Private Function GetProperties(ByVal ob As Object, Optional ByVal sOptFileName As String = Nothing) As Boolean
        Dim bRes As Boolean = False
        Try
            Dim sFolder As String
            If sOptFileName IsNot Nothing Then
                sFolder = sOptFileName
            Else
                sFolder = ob.GetType.Name
                sFolder = sFolder.Substring(1, sFolder.Length - 1)
            End If

            ' With the default name, a cRack object is read from sConfigFolder\Rack.xml.
            Dim fl As New System.IO.FileInfo(sConfigFolder & "\" & sFolder & ".xml")
            If Not fl.Exists Then Return bRes

            Dim listOfProperties() As System.Reflection.PropertyInfo = ob.GetType().GetProperties()
            Dim pi As System.Reflection.PropertyInfo
            Dim settings As New CSettings(True)
            For Each pi In listOfProperties
                Dim sPropertyType As String = pi.PropertyType.ToString

                ' The dispatch compares full type-name strings, so enums, nullables and other
                ' types fall into Case Else and keep their current values.
                Select Case sPropertyType
                    Case "System.String"
                        ' get string
                        Dim so As String = String.Empty
                        Dim sa As String = settings.GetSetting(sFolder, sFolder, pi.Name, so)
                        If pi.CanWrite Then
                            pi.SetValue(ob, sa, Nothing)
                        End If

                    Case "System.Int32"
                        ' get integer
                        Dim io As Integer = -1
                        ' Assigning the result to the typed local converts the returned value
                        ' before SetValue. Read-only properties are read but never set.
                        Dim ia As Integer = settings.GetSetting(sFolder, sFolder, pi.Name, io)
                        If pi.CanWrite Then
                            pi.SetValue(ob, ia, Nothing)
                        End If

                    Case "System.Boolean"
                        ' get boolean
                        Dim bo As Boolean = False
                        Dim ba As Boolean = settings.GetSetting(sFolder, sFolder, pi.Name, bo)
                        If pi.CanWrite Then
                            pi.SetValue(ob, ba, Nothing)
                        End If

                    Case "System.Double"
                        Dim do1 As Double = -1
                        Dim da As Double = settings.GetSetting(sFolder, sFolder, pi.Name, do1)
                        If pi.CanWrite Then
                            pi.SetValue(ob, da, Nothing)
                        End If

                    Case "System.Single"
                        Dim so1 As Single = -1
                        Dim sa As Single = settings.GetSetting(sFolder, sFolder, pi.Name, so1)
                        If pi.CanWrite Then
                            pi.SetValue(ob, sa, Nothing)
                        End If
                    Case Else

                End Select
            Next
            settings = Nothing
            pi = Nothing
            listOfProperties = Nothing
            ' True is returned only when the loop finishes. An exception part-way through returns
            ' False, and properties set before it keep their new values.
            bRes = True
            GC.Collect()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            bRes = False
        End Try
        Return bRes
    End Function

#End Region

#Region "Main Menu Items"
    Private Sub mnuSystemShutdown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemShutdown.Click
        Try
            Dim mb As DialogResult = MessageBox.Show("Shutdown?", Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If mb = Windows.Forms.DialogResult.Yes Then
                Application.Exit()
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuSystemScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemScan.Click
        Try
            ' The scan button is disabled before the rack ID is requested, and enabled again when
            ' no scan starts.
            btnScan.Enabled = False
            ' get the ID and start the scan
            Dim bGotRackID = GetRackID()
            If bGotRackID Then
                Scan()
            Else
                btnScan.Enabled = True
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Flips the same blZooming flag as btnFullScreenDecoding_Click and uses the same images, 3 for
    ''' on and 2 for off.
    ''' </summary>
    Private Sub mnuSystemMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemMax.Click
        Try
            blZooming = Not blZooming
            If blZooming Then
                btnFullScreenDecoding.Image = ImageListBar.Images(3)
            Else
                btnFullScreenDecoding.Image = ImageListBar.Images(2)
            End If

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Runs on every change of the check state, including one made from code, so the serial port
    ''' opens or closes to follow it.
    ''' </summary>
    Private Sub mnuExportCOM_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExportCOM.CheckStateChanged
        Try
            If mnuExportCOM.Checked Then
                oCOM.OpenPort()
            Else
                oCOM.ClosePort()
            End If

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)

        End Try
    End Sub


    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Try
            Dim frm As frmSplash
            frm = New frmSplash
            ' blAbout is set before ShowDialog, so the splash form opens in its About mode and
            ' shows modally.
            frm.blAbout = True
            frm.ShowDialog()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

#Region "Configuration Items"
    Private Sub mnuExportCSV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportCSV.CheckedChanged
        Try
            If mnuExportCSV.Checked Then
                ' The CSV tab is added only when absent and removed only when present, so repeated
                ' toggles never add it twice.
                If tabControl1.TabPages.IndexOf(tabCSV) = -1 Then
                    tabControl1.TabPages.Add(tabCSV)
                End If
            Else
                If tabControl1.TabPages.IndexOf(tabCSV) > -1 Then
                    tabControl1.TabPages.Remove(tabCSV)
                End If
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The VM CSV menu item adds and removes tabVMXML in the same way as the CSV tab.
    ''' </summary>
    Private Sub mnuExportVMCSV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportVMCSV.CheckedChanged
        Try
            If mnuExportVMCSV.Checked Then
                If tabControl1.TabPages.IndexOf(tabVMXML) = -1 Then
                    tabControl1.TabPages.Add(tabVMXML)
                End If
            Else
                If tabControl1.TabPages.IndexOf(tabVMXML) > -1 Then
                    tabControl1.TabPages.Remove(tabVMXML)
                End If
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub


#End Region
#End Region

 
End Class
