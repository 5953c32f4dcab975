Imports System.IO
Imports System.Reflection

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Settings "

    Private oMainSettings As New cMainSettings

    ''' <summary>
    ''' Sets the menus and options from MainSettings.config and the chosen scanner.
    ''' </summary>
    Private Sub GetSettings()
        Try
            oMainSettings.LoadAppSettings()
            With oMainSettings
                txtNoRead.Text = .sNoRead
                txtNoTube.Text = .sNoTube
                txtRackIDFixed.Text = .sRackIDFixed
                mnuExportCSV.Checked = .blExportCSV
                mnuExportVMCSV.Checked = .blExportVMCSV
                mnuExportXML.Checked = .blExportXML
                mnuExportXL.Checked = .blExportXL
                mnuExportCOM.Checked = .blExportCOM
                mnuExportODBC.Checked = .blExportODBC
                If .blRackIDManual Then
                    SetRackIDMethod(mnuRackIDBefore)
                ElseIf .blRackIDAfter Then
                    SetRackIDMethod(mnuRackIDAfter)
                ElseIf .blRackIDFixed Then
                    SetRackIDMethod(mnuRackIDFixed)
                ElseIf .blRackIDTCP Then
                    SetRackIDMethod(mnuRackIDTCPIP)
                Else
                    SetRackIDMethod(mnuRackIDDate)
                End If
                mnuSystemDecodeNormal.Checked = .blNormalDecode
                mnuSystemDecodeIntensive.Checked = Not .blNormalDecode
                If .blFullScreen <> blZooming Then btnFullScreenDecoding_Click(Me, EventArgs.Empty)
                ImageProToolStripMenuItem.Checked = .blShowImageControl
                mnuStartMinimized.Checked = .blStartMinimized
                mnuAutoLoginAdmin.Checked = .blAutoLoginAdmin
                mnuAutoLoginUser.Checked = .blAutoLoginUser
                mnuConfigDisableZoom.Checked = .blDisableZoom
                If .iQuickSelect > -1 AndAlso .iQuickSelect < cboRackSize1.Items.Count Then cboRackSize1.SelectedIndex = .iQuickSelect
                numRows1.Value = .iNumRows
                numCols1.Value = .iNumCols
                numExpected1.Value = Math.Min(.iExpectedTubes1, numExpected1.Maximum)
                mnuTCPIPEnable.Checked = .blEnableTCP
            End With
            GetProperties(oScanner, "Scanner")
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the menus and options to MainSettings.config, and the chosen scanner.
    ''' </summary>
    Private Sub SaveSettings()
        With oMainSettings
            .sNoRead = txtNoRead.Text
            .sNoTube = txtNoTube.Text
            .sRackIDFixed = txtRackIDFixed.Text
            .blExportCSV = mnuExportCSV.Checked
            .blExportVMCSV = mnuExportVMCSV.Checked
            .blExportXML = mnuExportXML.Checked
            .blExportXL = mnuExportXL.Checked
            .blExportCOM = mnuExportCOM.Checked
            .blExportODBC = mnuExportODBC.Checked
            .blRackIDDate = mnuRackIDDate.Checked
            .blRackIDManual = mnuRackIDBefore.Checked
            .blRackIDAfter = mnuRackIDAfter.Checked
            .blRackIDFixed = mnuRackIDFixed.Checked
            .blRackIDTCP = mnuRackIDTCPIP.Checked
            .blNormalDecode = mnuSystemDecodeNormal.Checked
            .blFullScreen = blZooming
            .blShowImageControl = ImageProToolStripMenuItem.Checked
            .blStartMinimized = mnuStartMinimized.Checked
            .blAutoLoginAdmin = mnuAutoLoginAdmin.Checked
            .blAutoLoginUser = mnuAutoLoginUser.Checked
            .blDisableZoom = mnuConfigDisableZoom.Checked
            .blEnableTCP = mnuTCPIPEnable.Checked
            .iQuickSelect = cboRackSize1.SelectedIndex
            .iNumRows = Convert.ToInt32(numRows1.Value)
            .iNumCols = Convert.ToInt32(numCols1.Value)
            .iExpectedTubes1 = Convert.ToInt32(numExpected1.Value)
            .SaveAppSettings()
        End With
        SaveProperties(oScanner, "Scanner")
    End Sub

#End Region

#Region " Scan and Decode "

    Private aContrast1(,) As Double

    ''' <summary>
    ''' Removes the previous scan's image; True when it cannot be removed, which stops the scan.
    ''' </summary>
    Private Function DeleteFiles(ByVal sImageName As String) As Boolean
        Try
            If sImageName <> String.Empty Then File.Delete(sImagesFolder & "\" & sImageName)
            Return False
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            MessageBox.Show("The previous scan image could not be removed: " & ex.Message)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' The rack area of the current rack type, in inches.
    ''' </summary>
    Private Function GetImageSize() As RectangleF
        With oRackSettings
            Return New RectangleF(.R1Left, .R1Top, .R1Width, .R1Height)
        End With
    End Function

    Private Sub Acquisition1_ImageAcquired(ByVal sender As Object, ByVal e As Atalasoft.Twain.AcquireEventArgs) Handles Acquisition1.ImageAcquired
        Try
            tScanEnd = Environment.TickCount
            device.Close()
            If blSettingScanArea Then
                SaveImage(e.Image, "setup.bmp")
                fSetScanArea.ProcessImage(e.Image)
            Else
                sImageName = "Rack" & Now.ToString("yyyyMMddHHmmss") & ".bmp"
                SaveImage(e.Image, sImageName)
                DecodeImage()
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub SaveImage(ByVal oImage As Bitmap, ByVal sName As String)
        Using fs As New FileStream(sImagesFolder & "\" & sName, FileMode.Create)
            oImage.Save(fs, Imaging.ImageFormat.Bmp)
        End Using
    End Sub

    ''' <summary>
    ''' Loads the scanned image into the decoding view and starts it; mvSmart1_Started enables the
    ''' decoder and oCallback raises Finished when the rack is read or the time is up.
    ''' </summary>
    Private Sub DecodeImage()
        With oCallback
            .NumOfCols = oCurrentRack.NumCols
            .NumOfRows = oCurrentRack.NumRows
            .NumOfCodes = oCurrentRack.NumOfCodes
            .ExpectedTubes = oCurrentRack.ExpectedTubes
        End With
        ShowStatus("Decoding Rack")
        oStatus.StringStatus = "Decoding"
        Dim oGraph As MVSmartControl.IMVSCFilterGraph = CType(mvSmart1.GetOcx(), MVSmartControl.IMVSCFilterGraph)
        oGraph.Stop()
        CType(oGraph.GetFilter("FileSource"), MVImageFileSource.CMVImageFileSource).ImageFile = sImagesFolder & "\" & sImageName
        blLoaded = True
        blDecoding = True
        blFinished = False
        timFinished.Interval = 100
        timFinished.Enabled = True
        oGraph.Start()
    End Sub

    ''' <summary>
    ''' Decodes the last scanned image again.
    ''' </summary>
    Private Sub TestImage()
        If sImageName <> String.Empty AndAlso File.Exists(sImagesFolder & "\" & sImageName) Then
            ResetGUI()
            tStart = Environment.TickCount
            tScanEnd = tStart
            DecodeImage()
        End If
    End Sub

    ''' <summary>
    ''' Raised off the UI thread; timFinished takes the result on.
    ''' </summary>
    Private Sub oCallback_Finished(ByVal acontrast(,) As Double, ByVal acodes(,) As String, ByVal aDensity(,) As Integer) Handles oCallback.Finished
        aContrast1 = CType(acontrast.Clone(), Double(,))
        aRack1 = CType(acodes.Clone(), String(,))
        blFinished = True
    End Sub

    Private Sub timFinished_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timFinished.Tick
        If Not blFinished Then Return
        blFinished = False
        timFinished.Enabled = False
        Try
            DecodeFinished()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A position with a code keeps it; one the decoder saw a mark in (it has a contrast) but could
    ''' not read is a No Read, and one it found nothing in is a No Tube.
    ''' </summary>
    Private Function BuildRack(ByVal aCodes(,) As String, ByVal aContrast(,) As Double) As String(,)
        Dim aRack(aCodes.GetUpperBound(0), aCodes.GetUpperBound(1)) As String
        For iCol As Integer = 0 To aCodes.GetUpperBound(0)
            For iRow As Integer = 0 To aCodes.GetUpperBound(1)
                If aCodes(iCol, iRow) IsNot Nothing Then
                    aRack(iCol, iRow) = aCodes(iCol, iRow)
                ElseIf aContrast(iCol, iRow) > 0 Then
                    aRack(iCol, iRow) = txtNoRead.Text
                Else
                    aRack(iCol, iRow) = txtNoTube.Text
                End If
            Next
        Next
        Return aRack
    End Function

    Private Sub DecodeFinished()
        tEnd = Environment.TickCount
        CType(mvSmart1.GetOcx(), MVSmartControl.IMVSCFilterGraph).Stop()
        blDecoding = False
        If blZooming Then ShowMax(False)
        aRack1 = BuildRack(aRack1, aContrast1)
        If blAskForRackID Then
            blAskForRackID = False
            Dim frm As New frmRackID
            Dim sPressed As String = Now.AddMilliseconds(tStart - tEnd).ToString("yyyyMMdd-HHmmss")
            Dim dr As DialogResult = frm.ShowDialog(Me, sPressed, True)
            lblRackID1.Text = If(dr = Windows.Forms.DialogResult.OK, frm.RackID, sPressed)
            oCurrentRack.RackID = lblRackID1.Text
            frm.Dispose()
        End If
        ShowResults()
        oStatus.DataReady = True
        oStatus.StringStatus = "Ready"
        ChangeScanIcon(False)
        mnuSystemScan.Enabled = True
        StartZoomPass()
    End Sub

    ''' <summary>
    ''' Shows aRack1 in the grid, the results table and the counts, with the scan and decode times.
    ''' </summary>
    Private Sub ShowResults()
        oResults1.SetRack(aRack1, txtNoRead.Text, txtNoTube.Text)
        ShowGridResults(dgRack1, aRack1, oCurrentRack)
        ' Mono's columns do not inherit the grid's style, which printing the grid draws with.
        For Each oColumn As DataGridViewColumn In dgRack1.Columns
            oColumn.DefaultCellStyle = dgRack1.DefaultCellStyle.Clone()
        Next
        ShowTableResults(txtResults1, aRack1, oCurrentRack)
        dgResults1.Rows(0).Cells("colData1").Value = oResults1.Reads
        dgResults1.Rows(1).Cells("colData1").Value = oResults1.NoReads
        dgResults1.Rows(2).Cells("colData1").Value = oResults1.NoTubes
        If server IsNot Nothing Then
            server.p1DData = GetRemoting1DData()
            server.p2DData = GetRemoting2DData()
        End If
        lblDecodeTime.Text = "Scan: " & ((tScanEnd - tStart) * 0.001).ToString("0.00") & " s  Decode: " & ((tEnd - tScanEnd) * 0.001).ToString("0.00") & " s"
    End Sub

    ''' <summary>
    ''' Switches the decoding view to full screen, with the small close window over it.
    ''' </summary>
    Private Sub ShowMax(ByVal blMax As Boolean)
        iMaxCurrentRack = 1
        CType(mvSmart1.GetOcx(), MVSmartControl.IMVSCFullScreen).FullScreen = blMax
        fClose.Visible = blMax
    End Sub

#End Region

#Region " Zoom Pass and Exports "

    Private lZoomTubes As New List(Of Point)
    Private sZoomCode As String = String.Empty

    ''' <summary>
    ''' Goes back over the No Read tubes one by one in the zoom view, unless Disable Zoom is
    ''' checked; the exports run when the pass ends, or at once when there is none.
    ''' </summary>
    Private Sub StartZoomPass()
        lZoomTubes.Clear()
        If Not mnuConfigDisableZoom.Checked Then
            For iCol As Integer = 0 To aRack1.GetUpperBound(0)
                For iRow As Integer = 0 To aRack1.GetUpperBound(1)
                    If aRack1(iCol, iRow) = txtNoRead.Text Then lZoomTubes.Add(New Point(iCol, iRow))
                Next
            Next
        End If
        If lZoomTubes.Count = 0 Then
            ExportRack()
            Return
        End If
        ChangeScanIcon(True)
        ShowStatus("Zooming on unread tubes")
        blZoomLoaded = False
        ZoomNextTube()
    End Sub

    ''' <summary>
    ''' Sets the zoom area on the next unread tube's cell and starts the zoom view.
    ''' </summary>
    Private Sub ZoomNextTube()
        Dim oGraph As MVSmartControl.IMVSCFilterGraph = CType(mvSmartZoom.GetOcx(), MVSmartControl.IMVSCFilterGraph)
        oGraph.Stop()
        If blCancelZoom OrElse lZoomTubes.Count = 0 Then
            EndZoomPass()
            Return
        End If
        If Not blZoomLoaded Then
            CType(oGraph.GetFilter("FileSource"), MVImageFileSource.CMVImageFileSource).ImageFile = sImagesFolder & "\" & sImageName
            Dim oZoom As MVZoom.IMVZoom = CType(oGraph.GetFilter("MV Zoom"), MVZoom.IMVZoom)
            Dim iX, iY As Integer
            oZoom.GetZoomArea(iX, iY, iMaxWidth, iMaxHeight)
            iMinLeft = iX
            blZoomLoaded = True
        End If
        Dim sCellWidth As Single = iMaxWidth / (aRack1.GetUpperBound(0) + 1)
        Dim sCellHeight As Single = iMaxHeight / (aRack1.GetUpperBound(1) + 1)
        iCentreX = CInt(iMinLeft + (lZoomTubes(0).X + 0.5) * sCellWidth)
        iCentreY = CInt((lZoomTubes(0).Y + 0.5) * sCellHeight)
        CType(oGraph.GetFilter("MV Zoom"), MVZoom.IMVZoom).PutZoomArea(CInt(iCentreX - sCellWidth / 2), CInt(iCentreY - sCellHeight / 2), CInt(sCellWidth), CInt(sCellHeight))
        blSkipZoom = False
        blZoomCodeDone = False
        iTryCount = 0
        timZoomCode.Interval = 100
        timZoomCode.Enabled = True
        oGraph.Start()
    End Sub

    Private Sub mvSmartZoom_Started(ByVal sender As Object, ByVal e As EventArgs) Handles mvSmartZoom.Started
        Dim oDecoder As SteribarDecoder.CSteribarDecoder = CType(CType(mvSmartZoom.GetOcx(), MVSmartControl.IMVSCFilterGraph).GetFilter("Decoder"), SteribarDecoder.CSteribarDecoder)
        oDecoder.Enable(SteribarDecoder.SymbolType.Symbol36F, True)
        oDecoder.SetInterface(oCallbackZoom)
    End Sub

    ''' <summary>
    ''' Raised off the UI thread; timZoomCode takes the code on.
    ''' </summary>
    Private Sub oCallbackZoom_GotCode(ByVal sCode As String) Handles oCallbackZoom.GotCode
        If String.IsNullOrEmpty(sCode) Then Return
        sZoomCode = sCode
        blZoomCodeDone = True
    End Sub

    ''' <summary>
    ''' Puts a zoomed code into its cell, and moves on after a code, a skip or three seconds.
    ''' </summary>
    Private Sub timZoomCode_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timZoomCode.Tick
        Try
            iTryCount += 1
            If blZoomCodeDone Then aRack1(lZoomTubes(0).X, lZoomTubes(0).Y) = sZoomCode
            If blZoomCodeDone OrElse blSkipZoom OrElse blCancelZoom OrElse iTryCount >= 30 Then
                timZoomCode.Enabled = False
                If lZoomTubes.Count > 0 Then lZoomTubes.RemoveAt(0)
                ZoomNextTube()
            End If
        Catch ex As Exception
            timZoomCode.Enabled = False
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub EndZoomPass()
        timZoomCode.Enabled = False
        ChangeScanIcon(False)
        ShowResults()
        oStatus.DataReady = True
        ShowStatus("Finished")
        If Not blcancelZoomExport Then ExportRack()
    End Sub

    ''' <summary>
    ''' Sends the rack shown to every checked export; a failing export does not stop the next.
    ''' The exports read row A from the last row index, as GetRemoting2DData lays the rack out.
    ''' </summary>
    Private Sub ExportRack()
        Dim sRackID As String = lblRackID1.Text
        Dim aData(,) As String = GetRemoting2DData()
        Dim aExports() As Object = {If(mnuExportCSV.Checked, oCSVControl, Nothing), If(mnuExportVMCSV.Checked, oVMCSV, Nothing), _
                                    If(mnuExportXML.Checked, oXML, Nothing), If(mnuExportXL.Checked, oXL, Nothing), _
                                    If(mnuExportCOM.Checked, oCOM, Nothing), If(mnuExportODBC.Checked, oODBC, Nothing)}
        For Each oExport As Object In aExports
            If oExport Is Nothing Then Continue For
            Try
                oExport.RackID = sRackID
                oExport.RackData = aData
                oExport.SendRack()
            Catch ex As Exception
                Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
                MessageBox.Show("Export failed: " & ex.Message, "Export", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Next
    End Sub

#End Region

End Class
