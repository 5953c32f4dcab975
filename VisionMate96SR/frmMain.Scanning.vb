' Handles two jobs on the main form: shutting it down and starting a rack scan. On close, the
' remoting server, the single-tube object and the TWAIN device are released first. Settings and
' custom racks are saved only when a scanner is present. Scan disables the scan controls, deletes
' files and resets the results display. It then opens and configures the device, resets the shared
' oStatus flags, clears the image loaded in both MVSmart file sources, and starts a non-modal
' acquire. Each failure path turns the scan controls back on.
#Region " Imports "

Imports System.Threading
Imports Atalasoft.Twain
Imports System.Runtime.Remoting
Imports VisionMate96_SR.modGlobal
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports GemBox.Spreadsheet
Imports Microsoft.Win32
Imports System.Management

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Globals "

#Region " Controls "

#End Region

#Region " Export Objects "

#End Region

#End Region 'Globals

#Region " Form Events "

    ''' <summary>
    ''' Each cleanup step has its own Try, so a failure is logged and the later saves and disposals
    ''' still run. The first three releases happen whatever blNoScanner holds.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Not server Is Nothing Then
            ' The server's flag is set and the remoting timer is stopped before the reference is
            ' dropped, so no further Tick runs against the old server.
            server.pUIClosing = True
            timRemotingServer.Enabled = False
            server = Nothing
            GC.Collect()
        End If

        If Not oSingleTube Is Nothing Then
            oSingleTube.Close()
            oSingleTube.Dispose()
        End If

        Try
            ' Unlike the two steps above, closing the device is guarded: an error from Close or
            ' Dispose is logged and shutdown carries on.
            If Not device Is Nothing Then
                device.Close()
                device.Dispose()
                device = Nothing
                GC.Collect()
            End If
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try

        ' Rack and export settings are saved only when a scanner is present. With no scanner, only
        ' fClose is disposed after this point.
        If blNoScanner = False Then

            Try
                ' The custom racks are written before the reference is cleared. If the write
                ' throws, oCustRack keeps its reference.
                oCustRack.WriteCustomRacks()
                oCustRack = Nothing
                GC.Collect()
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try

            'RACK STUFF
            Try
                If Not oImageControl Is Nothing Then
                    ' Each settings object is saved only if it was created; a Nothing object is
                    ' skipped instead of raising.
                    SaveProperties(oImageControl, Nothing)
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try

            Try
                If Not oCSVControl Is Nothing Then
                    SaveProperties(oCSVControl, Nothing)
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try
            Try
                If Not oVMCSV Is Nothing Then
                    SaveProperties(oVMCSV, Nothing)
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try
            Try
                If Not oXML Is Nothing Then
                    SaveProperties(oXML, Nothing)
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try
            Try
                If Not oXL Is Nothing Then
                    SaveProperties(oXL, Nothing)
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try
            Try
                If Not oCOM Is Nothing Then
                    SaveProperties(oCOM, Nothing)
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try
            Try
                If Not oODBC Is Nothing Then
                    SaveProperties(oODBC, Nothing)
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try
            Try
                If Not oTCPSettings Is Nothing Then
                    ' The order is: save the settings, close the TCP/IP connection, then drop the
                    ' reference. A throw from SaveProperties skips the disconnect.
                    SaveProperties(oTCPSettings, Nothing)
                    DisconnectTCPIP()
                    oTCPSettings = Nothing
                    GC.Collect()
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try

            Try
                If Not oTCPServer Is Nothing Then
                    oTCPServer = Nothing
                    GC.Collect()
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try

            Try
                If Not oCurrentRack Is Nothing Then
                    ' The current rack is the only object saved with a name, "Rack1"; the others
                    ' pass Nothing.
                    SaveProperties(oCurrentRack, "Rack1")
                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try

            'SEARCH
            Try
                If Not fSearch Is Nothing Then
                    fSearch.Dispose()
                    fSearch = Nothing
                    GC.Collect()

                End If
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try

            Try
                ' The general settings are saved last, after every per-object save has been
                ' attempted.
                SaveSettings()
            Catch ex As Exception
                Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            End Try
        End If

        Try
            ' This step runs whether or not a scanner was present.
            If Not fClose Is Nothing Then
                fClose.Dispose()
                fClose = Nothing
                GC.Collect()
            End If
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

#End Region

#Region " Utility "

    ''' <summary>
    ''' Application.DoEvents pumps pending messages so the new label text paints even while the UI
    ''' thread stays busy with the scan. Queued user input can also run at this point.
    ''' </summary>
    Private Sub ShowStatus(ByVal sStatus As String)
        Try
            Me.lblStatus.Text = sStatus
            Application.DoEvents()
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the summary grid with exactly three rows, labelled "Reads:", "No Reads:" and "No
    ''' Tubes:", each with an empty value. It also empties the rack grid and the text results before
    ''' a new scan.
    ''' </summary>
    Private Sub ResetGUI()
        Try

            Dim dg As DataGridView = Me.dgResults1
            ' SuspendLayout and ResumeLayout wrap the row rebuild, so the grid lays itself out
            ' once instead of after every Add.
            dg.SuspendLayout()
            dg.Rows.Clear()
            dg.Rows.Add()
            dg.Rows.Add()
            dg.Rows.Add()
            dg.Rows(0).Cells("colData1").Value = String.Empty
            dg.Rows(1).Cells("colData1").Value = String.Empty
            dg.Rows(2).Cells("colData1").Value = String.Empty
            dg.Rows(0).Cells("colName1").Value = "Reads:"
            dg.Rows(1).Cells("colName1").Value = "No Reads:"
            dg.Rows(2).Cells("colName1").Value = "No Tubes:"
            ' Deselecting every cell means no row shows as highlighted after the rows are added
            ' again.
            For Each row As DataGridViewRow In dg.Rows
                row.Cells("colName1").Selected = False
                row.Cells("colData1").Selected = False
            Next
            dg.ResumeLayout()
            dg.Refresh()
            dg = Nothing

            dgRack1.Rows.Clear()
            ' The columns are removed as well as the rows, so the rack grid starts with no layout
            ' until the next rack fills it.
            dgRack1.Columns.Clear()
            txtResults1.Text = String.Empty

            Application.DoEvents()
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables the whole form in one step instead of control by control.
    ''' </summary>
    Private Sub EnableGUI(ByVal blEnabled As Boolean)
        Me.Enabled = blEnabled

    End Sub

#End Region 'Utility

#Region " Scanning "

    ''' <summary>
    ''' This is also used while the scan area is being set, when blSettingScanArea is True. In that
    ''' mode the scan controls stay as they are, the normal DPI is used, and the full scanner bed is
    ''' captured.
    ''' </summary>
    Public Sub Scan()
        Try
            If Not blSettingScanArea Then
                btnScan.Enabled = False
                mnuSystemScan.Enabled = False
            End If

            ' A True result stops the scan before the GUI is reset or the scanner is opened, and
            ' scanning is offered again.
            Dim blAbort As Boolean = DeleteFiles(sImageName)
            If blAbort Then
                btnScan.Enabled = True
                mnuSystemScan.Enabled = True
                Exit Sub
            End If

            ' Clears the zoom cancel and skip flags, so a cancel from the previous scan does not
            ' carry into this one.
            blCancelZoom = False
            blcancelZoomExport = False
            blSkipZoom = False
            ResetGUI()

            ' An open failure is shown to the user and ends the scan with nothing acquired; the
            ' scan can then be tried again.
            Try
                device.Open()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                btnScan.Enabled = True
                mnuSystemScan.Enabled = True
                Exit Sub
            End Try

            ' Native transfer with BMP format is set after Open succeeds, because the settings are
            ' applied to an open device.
            device.TransferMethod = TwainTransferMethod.TWSX_NATIVE
            device.FileFormat = SourceImageFormat.Bmp

            ' The DPI choice works like this. If Intensive is checked and this is a normal scan,
            ' IntensiveDPI is used. If Intensive is checked while setting the scan area, NormalDPI
            ' is still used.
            Dim iDPI As Integer = oImageControl.NormalDPI
            If Not blSettingScanArea AndAlso mnuSystemDecodeIntensive.Checked Then
                iDPI = oImageControl.IntensiveDPI
            End If

            With device
                .AutoBrightness = False
                .AutomaticDeskew = False
                .AutomaticRotate = False
                .Resolution = New TwainResolution(iDPI, iDPI, UnitType.Inches)
                .Contrast = oImageControl.Contrast
                .Brightness = oImageControl.Brightness
                .Rotation = 270
                .Gamma = 50
                .PixelType = ImagePixelType.Grayscale
                .Filter = ImageFilterMode.Green
                .AutomaticBorderDetection = False
                .BitDepthReduction = BitDepthReductionMode.Diffusion
                .Units = UnitType.Inches
                ' In a normal scan, Frame and ImageLayout both come from GetImageSize.
                .Frame = GetImageSize()
                If Not blSettingScanArea Then
                    Dim oLayout As New TwainImageLayout(GetImageSize())
                    .ImageLayout = oLayout
                Else
                    ' In scan-area mode, the layout starts at (0,0) and spans PhysicalWidth by
                    ' PhysicalHeight, so the whole scanner bed is acquired.
                    Dim rFrame As RectangleF = .Frame
                    rFrame.Height = .PhysicalHeight
                    rFrame.Width = .PhysicalWidth
                    rFrame.X = 0
                    rFrame.Y = 0
                    .ImageLayout = New TwainImageLayout(rFrame)
                End If
                ' Rotation is 0 when acquisition starts; the 270 set above is in effect only while
                ' Frame and ImageLayout are assigned.
                .Rotation = 0
                ' fSetScanArea receives the bed's physical size in both modes.
                fSetScanArea.frameHeight = .PhysicalHeight
                fSetScanArea.frameWidth = .PhysicalWidth
                .HideInterface = True
                ' tStart holds Environment.TickCount, which is milliseconds since system start.
                tStart = Environment.TickCount
                ' With ModalAcquire False, the Acquire call at the end returns without waiting for
                ' the image.
                .ModalAcquire = False
                ' The shared status is set to scanning, with no data ready, nothing sent and not
                ' complete.
                With oStatus
                    .DataReady = False
                    .DataSent = False
                    .isComplete = False
                    .isInitialised = True
                    .isScanning = True
                    .StringStatus = "Scanning"
                End With
                ShowStatus("Scanning Rack")
            End With

            ' When blLoaded is set, the image file is cleared in the FileSource filter of both the
            ' main and zoom MVSmart graphs. Each graph has its own Try, so a failure on one still
            ' lets the other be cleared.
            If blLoaded Then
                Try
                    Trace.TraceInformation(Now.ToLongTimeString & " Loading FileSource")
                    Dim oGraph As MVSmartControl.IMVSCFilterGraph2 = CType(mvSmart1.GetOcx(), MVSmartControl.IMVSCFilterGraph2)
                    Dim oFileSource As MVImageFileSource.CMVImageFileSource = CType(oGraph.GetFilter("FileSource"), MVImageFileSource.CMVImageFileSource)
                    oFileSource.ImageFile = Nothing
                    oFileSource = Nothing
                    oGraph = Nothing
                    GC.Collect()
                Catch ex As Exception
                    Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.ToString)
                End Try

                Try
                    Trace.TraceInformation(Now.ToLongTimeString & " Loading FileSource")
                    Dim oGraph As MVSmartControl.IMVSCFilterGraph2 = CType(mvSmartZoom.GetOcx(), MVSmartControl.IMVSCFilterGraph2)
                    Dim oFileSource As MVImageFileSource.CMVImageFileSource = CType(oGraph.GetFilter("FileSource"), MVImageFileSource.CMVImageFileSource)
                    oFileSource.ImageFile = Nothing
                    oFileSource = Nothing
                    oGraph = Nothing
                    GC.Collect()
                Catch ex As Exception
                    Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.ToString)
                End Try
            End If

            ' blScanCancelled is cleared just before Acquire, so a cancel from an earlier scan
            ' cannot stop this one.
            blScanCancelled = False
            device.Acquire()
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
            ' The scan did not start: the scanner is let go and scanning is offered again.
            oStatus.isScanning = False
            oStatus.StringStatus = "Error"
            btnScan.Enabled = True
            mnuSystemScan.Enabled = True
            If device IsNot Nothing Then device.Close()
        End Try
    End Sub

#End Region

#Region " Build Rack"

#End Region

#Region " Rack Properties "

#Region " Custom Racks "

#End Region

#End Region

#Region " Search for Tubes "

#End Region

End Class

#Region " Timer Objects "

#End Region

#Region " Gain Control "

#End Region
