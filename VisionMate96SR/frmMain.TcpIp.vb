' Links the main form to a TCP command server, keeps menu-driven tab pages in step with their
' options, and prints text across pages. Commands from the server arrive as events. Each handler
' logs the command and may put the configured command text in front of its reply when EchoCommands
' is on. It then either answers at once from form controls or results, or leaves work in shared
' fields. Start Scan and Export Data only set flags, which a 500 ms timer polls so scanning and
' rack export run on the UI thread. Helpers that touch the form re-enter themselves through Invoke
' when called off that thread and read the shared fields their callers set just before.
Imports MVSmartControl
Imports System.Threading
Imports System.ComponentModel
Imports System.Drawing.Image


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    '***********************************************************************************************
    ' Class:	frmMain
    ' Purpose: Main form
    ' Created:  10th March 2009
    '**********************************************************************************************

    '***********************************************************************************************
    ' Routine: mnuExportCOM_CheckedChanged , mnuExportODBC_CheckedChanged, mnuExportXL_CheckedChanged
    ' Description: Show/hide the export results tabs
    ' Created:	13th March 2009
    '***********************************************************************************************
    Private Sub mnuExportCOM_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExportCOM.CheckedChanged
        Try

            ' Adds or removes the COM tab to match the menu check. The IndexOf test keeps the page
            ' from being added twice and only removes it when present. Add appends at the end, so
            ' tab order follows the order in which options are checked.
            If mnuExportCOM.Checked = True Then
                If tabControl1.TabPages.IndexOf(tabCOM) = -1 Then
                    tabControl1.TabPages.Add(tabCOM)
                End If

            Else
                If tabControl1.TabPages.IndexOf(tabCOM) > -1 Then
                    tabControl1.TabPages.Remove(tabCOM)
                End If


            End If
        Catch ex As Exception
            ' Errors are traced with the method signature and message and not rethrown, so a
            ' failed toggle leaves the tab as it was.
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    '***********************************************************************************************
    ' Routine: mnuExportCOM_CheckedChanged , mnuExportODBC_CheckedChanged, mnuExportXL_CheckedChanged
    ' Description: Show/hide the export results tabs
    ' Created:	13th March 2009
    '***********************************************************************************************
    Private Sub mnuExportODBC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExportODBC.CheckedChanged
        Try
            ' Same show/hide rule as the COM tab, applied to the ODBC page: IndexOf gives -1 when
            ' the page is not in the control.
            If mnuExportODBC.Checked = True Then
                If tabControl1.TabPages.IndexOf(tabODBC) = -1 Then
                    tabControl1.TabPages.Add(tabODBC)
                End If

            Else
                If tabControl1.TabPages.IndexOf(tabODBC) > -1 Then
                    tabControl1.TabPages.Remove(tabODBC)
                End If


            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    '***********************************************************************************************
    ' Routine: mnuExportCOM_CheckedChanged , mnuExportODBC_CheckedChanged, mnuExportXL_CheckedChanged
    ' Description: Show/hide the export results tabs
    ' Created:	13th March 2009
    '***********************************************************************************************
    Private Sub mnuExportXL_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExportXL.CheckedChanged
        Try

            ' Same show/hide rule, applied to the XL page.
            If mnuExportXL.Checked = True Then
                If tabControl1.TabPages.IndexOf(tabXL) = -1 Then
                    tabControl1.TabPages.Add(tabXL)
                End If

            Else
                If tabControl1.TabPages.IndexOf(tabXL) > -1 Then
                    tabControl1.TabPages.Remove(tabXL)
                End If
            End If


        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    '***********************************************************************************************
    ' Routine: mnuExportCOM_CheckedChanged , mnuExportODBC_CheckedChanged, mnuExportXL_CheckedChanged
    ' Description: Show/hide the export results tabs
    ' Created:	13th March 2009
    '***********************************************************************************************
    Private Sub mnuExportXML_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExportXML.CheckedChanged
        Try

            ' Same show/hide rule, applied to the XML page.
            If mnuExportXML.Checked = True Then
                If tabControl1.TabPages.IndexOf(tabXML) = -1 Then
                    tabControl1.TabPages.Add(tabXML)
                End If

            Else
                If tabControl1.TabPages.IndexOf(tabXML) > -1 Then
                    tabControl1.TabPages.Remove(tabXML)
                End If
            End If


        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    '***********************************************************************************************
    ' Routine: FindTube
    ' Description: Find the tube with the given location
    ' Created:	11/7/08
    '**********************************************************************************************
    Function FindTube(ByRef dg As DataGridView, ByRef oRackType As cRack, ByVal STubeToFind As String, ByVal blTrimLeadingZeros As Boolean) As Boolean
        Dim j As Integer
        Dim i As Integer
        Dim iNumRows As Integer
        Dim iNumCols As Integer
        Dim sTubeValue As String
        Dim sCol As String
        Dim sRow As String
        Dim iRowMatchCount As Integer
        Dim iColMatchCount As Integer
        Dim blFound As Boolean
        Dim oInstrument As cResults
        Dim oVal(,) As String
        Dim k As Integer
        Dim iLength As Integer

        ' The search covers the rack's NumCols by NumRows cells, column by column and then row by
        ' row within each column, so the grid must have at least that many rows and columns.
        iNumCols = oRackType.NumCols
        iNumRows = oRackType.NumRows
        blFound = False
        Try
            oInstrument = oResults1
            oVal = oInstrument.GetRack
            For j = 0 To iNumCols - 1
                For i = 0 To iNumRows - 1
                    sTubeValue = dg.Rows(i).Cells(j).Value

                    ' Only the cell text is trimmed, not STubeToFind. With trimming on, a cell
                    ' holding "00123" becomes "123" and matches a search for "123" but not one for
                    ' "00123".
                    If blTrimLeadingZeros Then
                        sTubeValue = sTubeValue.TrimStart(CChar("0"))
                    End If
                    ' The comparison ignores case, so a cell "ab12" matches a search for "AB12".
                    If sTubeValue.ToLower = STubeToFind.ToLower Then
                        sCol = dg.Columns(j).HeaderText
                        sRow = dg.Rows(i).HeaderCell.Value
                        ' Every matching cell is selected, but fSearch.Result is overwritten on
                        ' each match. With duplicates it shows the last match in column-then-row
                        ' order.
                        If fSearch IsNot Nothing Then
                            fSearch.Result = "Location: " & sRow & ":" & sCol
                        End If
                        ' Shows the first tab page and repaints the tab control before the
                        ' matching cell is selected.
                        tabControl1.TabPages.Item(0).Show()
                        Me.tabControl1.Refresh()
                        dg.Rows(i).Cells(j).Selected = True
                        blFound = True

                    Else
                        ' Non-matching cells are deselected, so after the loops the grid's
                        ' selection is exactly the matches from this search.
                        dg.Rows(i).Cells(j).Selected = False
                    End If

                Next
            Next

            ' True when at least one cell matched; an exception is traced and reported as not
            ' found.
            FindTube = blFound
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
            FindTube = False
        End Try

    End Function
    '***********************************************************************************************
    ' Cycle the linear filter type of the running camera image
    '***********************************************************************************************
    Private Sub timLinear_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timLinear.Tick
        Try


            Try


                Dim SmartCtrl As MVSmartControl.IMVSCFilterGraph
                SmartCtrl = DirectCast(mvSmart1.GetOcx, MVSmartControl.IMVSCFilterGraph)
                ' The filter is only changed while the graph is running; otherwise the tick does
                ' nothing but release the graph reference.
                If SmartCtrl.State = IMVSCFGState.IMVSCFGS_RUNNING Then
                    'image filter
                    Dim linFilter As MVLinFilter.IMVLinFilter
                    linFilter = DirectCast(SmartCtrl.GetFilter("MV Linear Filter"), MVLinFilter.IMVLinFilter)
                    ' Cycles Custom to Reserved to None. None or any other type goes to Custom, so
                    ' once in the cycle three ticks bring the filter back to where it started.
                    If linFilter.FilterType = MVLinFilter.IMVLinFilterType.MVLFT_Custom Then
                        linFilter.FilterType = MVLinFilter.IMVLinFilterType.MVLFT_Reserved
                    ElseIf linFilter.FilterType = MVLinFilter.IMVLinFilterType.MVLFT_Reserved Then
                        linFilter.FilterType = MVLinFilter.IMVLinFilterType.MVLFT_None
                    Else
                        linFilter.FilterType = MVLinFilter.IMVLinFilterType.MVLFT_Custom
                    End If
                    linFilter = Nothing
                    GC.Collect() 'to return the instance to the COM interface if no longer required

                End If
                ' Dropping the graph reference and collecting lets its COM wrapper be released
                ' between ticks, as is done for the filter.
                SmartCtrl = Nothing
                GC.Collect()

            Catch ex As Exception
                Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
            End Try

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try

    End Sub
    '***********************************************************************************************
    ' Routine: 	mnuTCPIPEnable_CheckedChanged handle .checked  changed event
    ' Description:	Checked change event
    ' Created:	11/7/08
    '**********************************************************************************************
    Private Sub mnuTCPIPEnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTCPIPEnable.CheckedChanged
        Try
            ' Checking starts the server thread and a 500 ms poll timer that timTCP_Tick needs to
            ' act on Start Scan and Export Data. Unchecking stops the server and the timer
            ' together.
            If mnuTCPIPEnable.Checked = True Then
                InitialiseTCPIP()
                timTCP.Interval = 500
                timTCP.Enabled = True
            Else
                DisconnectTCPIP()
                timTCP.Enabled = False
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    '***********************************************************************************************
    ' Routine: mnuTCPIPEnable_CheckedChanged and 	mnuTCPIPConfig_CheckedChanged
    ' Description: Show/hide the TCP/IP server and log tabs
    ' Created:	4th March 2009
    '***********************************************************************************************
    Private Sub mnuTCPIPConfig_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTCPIPConfig.CheckedChanged
        Try


            ' The server and log tabs are added and removed as a pair, keyed on whether the server
            ' tab is present, so the log tab is added right after the server tab.
            If mnuTCPIPConfig.Checked = True Then
                If tabControl1.TabPages.IndexOf(tabTCPServer) = -1 Then
                    tabControl1.TabPages.Add(tabTCPServer)
                    tabControl1.TabPages.Add(tabTCPLog)

                End If

            Else
                If tabControl1.TabPages.IndexOf(tabTCPServer) > -1 Then
                    tabControl1.TabPages.Remove(tabTCPServer)
                    tabControl1.TabPages.Remove(tabTCPLog)
                End If

            End If


        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub

    '***********************************************************************************************
    ' Description:	Add the current TCP message to the top of the TCP log
    '**********************************************************************************************
    Private Sub ShowTCP()
        Try
            ' Handlers can call this off the UI thread. Invoke runs it on the UI thread and blocks
            ' until done, so the sTCPMessage the caller just set is the one logged.
            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(AddressOf ShowTCP))
            Else

                ' Each entry is prepended, so the newest line is at the top; the "hh" format gives
                ' a 12-hour clock time.
                txtTCPLog.Text = Now.ToShortDateString & " " & Now.ToString("hh:mm:ss") & " " & sTCPMessage & Chr(13) & Chr(10) + txtTCPLog.Text
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try

    End Sub

    ' *******************************************************************************
    ' Start the TCPIP servers
    ' *******************************************************************************
    Private Sub InitialiseTCPIP()
        Try
            ' An existing server object is reused, so disabling and re-enabling keeps the same
            ' instance and its event handlers.
            If oTCPServer Is Nothing Then
                oTCPServer = New cTCPServer
            End If


            With oTCPServer

                ' Each call starts a new thread running the server's Main; the field holds only
                ' the latest thread.
                ServerThread = New Thread(AddressOf .Main)
                ' A background thread does not keep the process alive once the form has closed.
                ServerThread.IsBackground = True
                ServerThread.Name = "TCPIPSERVER"

                ServerThread.IsBackground = True
                ServerThread.Start()
            End With

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    '***********************************************************************************************
    ' Description:	Disconnect from the TCPIP server
    ' Created:	7th July 2008
    '**********************************************************************************************
    Public Sub DisconnectTCPIP()
        Try
            ' StopServer is only called when a server exists, and the object is kept so
            ' InitialiseTCPIP can start it again.
            If oTCPServer Is Nothing = False Then

                oTCPServer.StopServer()
                GC.Collect()
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    ' client connected
    Private Sub oTCPServer_ClientConnected(ByVal sClientAddress As String) Handles oTCPServer.ClientConnected
        Try
            ' The shared log text must be set before ShowTCP reads it.
            sTCPMessage = "Client Connected: " & sClientAddress
            ShowTCP()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    ' Get Set current product
    Private Sub oTCPServer_GotChangeProduct(ByVal iNumRows As Integer, ByVal inumcols As Integer) Handles oTCPServer.GotChangeProduct
        Try
            sTCPMessage = "Command: Change Product"
            ShowTCP()
            ' eg Response ‘Q0940'
            Dim sResponse As String = String.Empty
            ' With EchoCommands on, the reply is the configured Change Product command text.
            ' Otherwise an empty reply is sent as the acknowledgement.
            If oTCPSettings.EchoCommands = True Then
                sResponse = oTCPSettings.cmdChangeProduct
            End If

            ' The reply goes out before the new size is applied. Rows and columns reach the UI
            ' thread through iIPRows and iIPCols, which must be set before ChangeProductTCPIP
            ' runs.
            oTCPServer.SendData(sResponse)
            iIPRows = iNumRows
            iIPCols = inumcols
            ChangeProductTCPIP()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try

    End Sub
    ' IP has requested to change the current product, show this on the form
    Private Sub ChangeProductTCPIP()


        Try
            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(AddressOf ChangeProductTCPIP))
            Else

                ' A value outside a control's range makes the setter throw, which is traced. If
                ' only the column count is out of range, the row count has already been applied.
                numRows1.Value = iIPRows
                numCols1.Value = iIPCols

            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try

    End Sub
    ' Export Data
    Private Sub oTCPServer_GotExportData(ByVal sRackNum As String) Handles oTCPServer.GotExportData
        Dim decValue As Decimal
        Dim s As String

        Try
            sTCPMessage = "Command: Export Data"
            ShowTCP()
            ' Export is not sent here. The flag is picked up by timTCP_Tick on its next tick, and
            ' the status is marked finished, sent and ready.
            blTCPGetData = True
            With oStatus
                .DataReady = True
                .DataSent = True
                .isComplete = True
                .isInitialised = True
                .isScanning = False
                .StringStatus = "Ready"
            End With

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try

    End Sub
    ' Get current product (number of rows and columns)
    Private Sub oTCPServer_GotGetCurrentProduct() Handles oTCPServer.GotGetCurrentProduct
        Try
            Dim sResponse As String
            Dim s As String

            sTCPMessage = "Command: Get Current Product"

            ShowTCP()
            ' eg Response ‘Q0940'
            Dim sHead As String
            sHead = String.Empty
            If oTCPSettings.EchoCommands = True Then
                sHead = oTCPSettings.cmdGetCurrentProduct
            End If
            sResponse = String.Empty
            ' Rows then columns, each padded to at least two digits. 8 rows and 12 columns give
            ' "0812", 16 and 24 give "1624"; a value of 100 or more is sent with three digits, not
            ' cut short.
            s = numRows1.Value.ToString
            If s.Length = 1 Then
                s = "0" & s
            End If
            sResponse = sResponse & s
            s = numCols1.Value.ToString
            If s.Length = 1 Then
                s = "0" & s
            End If
            sResponse = sResponse & s
            ' The echo header, when enabled, goes directly in front of the digits with no
            ' separator.
            oTCPServer.SendData(sHead & sResponse)
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try


    End Sub
    ' Got a request to send the decode time, give it to them
    Private Sub oTCPServer_GotGetDecodeTime() Handles oTCPServer.GotGetDecodeTime
        Try

            sTCPMessage = "Command: Get Decode Time"
            ShowTCP()
            ' eg Response ‘Q0940'
            Dim sHead As String
            sHead = String.Empty
            If oTCPSettings.EchoCommands = True Then
                sHead = oTCPSettings.cmdGetDecodeTime
            End If

            ' Sends the difference between tEnd and tScanEnd scaled by 0.001: a difference of 2500
            ' is sent as "2.5", formatted with the current culture.
            oTCPServer.SendData(sHead & ((tEnd - tScanEnd) * 0.001).ToString)
        Catch ex As Exception
            ' These handlers trace the method name, the current time and the full exception text,
            ' including its stack trace.
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)

        End Try
    End Sub
    ' Get number of reads
    Private Sub oTCPServer_GotGetNoReads() Handles oTCPServer.GotGetNoReads
        Try
            Dim sResponse As String
            Dim s As String

            sTCPMessage = "Command: Get No Reads"
            ShowTCP()
            ' eg Response ‘Q0940'
            Dim sHead As String
            sHead = String.Empty
            If oTCPSettings.EchoCommands = True Then
                sHead = oTCPSettings.cmdGetNoReads
            End If
            ' The count is appended as text straight after the optional header.
            oTCPServer.SendData(sHead & oResults1.NoReads)

        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)

        End Try


    End Sub
    ' Get number of tubes
    Private Sub oTCPServer_GotGetNoTubes() Handles oTCPServer.GotGetNoTubes
        Try


            Dim sResponse As String
            Dim s As String

            sTCPMessage = "Command: Get No Tubes"
            ShowTCP()
            ' eg Response ‘Q0940'
            Dim sHead As String
            sHead = String.Empty
            If oTCPSettings.EchoCommands = True Then
                sHead = oTCPSettings.cmdGetNoTubes
            End If
            ' Replies with oResults1.NoTubes after the optional header.
            oTCPServer.SendData(sHead & oResults1.NoTubes)
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)

        End Try



    End Sub
    ' Get numebr of reads
    Private Sub oTCPServer_GotGetReads() Handles oTCPServer.GotGetReads


        Try


            Dim sResponse As String
            Dim s As String

            sTCPMessage = "Command: Get Number of Reads"
            ShowTCP()

            ' eg Response ‘Q0940'
            Dim sHead As String
            sHead = String.Empty
            If oTCPSettings.EchoCommands = True Then
                sHead = oTCPSettings.cmdGetReads
            End If
            ' Replies with oResults1.Reads, not the NoReads value used by the Get No Reads
            ' command.
            oTCPServer.SendData(sHead & oResults1.Reads)
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)

        End Try


    End Sub
    ' get or set expected tubes
    Private Sub oTCPServer_GotGetSetExpectedTubes(ByVal iExpTubes As Integer) Handles oTCPServer.GotGetSetExpectedTubes
        Try
            Dim sHead As String = String.Empty
            If oTCPSettings.EchoCommands = True Then
                sHead = oTCPSettings.cmdGetSetExpectedTubes
            End If
            ' -1 means the client is asking for the value. Any other number is a new expected tube
            ' count to apply.
            If iExpTubes = -1 Then
                sTCPMessage = "Command: Get number of expected tubes"
                ' send number of expected tubes
                oTCPServer.SendData(sHead & numExpected1.Text)
            Else
                ' Set number of expected tubes
                sTCPMessage = "Command: Set number of expected tubes to " & iExpTubes.ToString
                ' SetExpectedTubesTCP reads iIPExpTubes on the UI thread. Because Invoke blocks,
                ' the control is updated before the acknowledgement below is sent.
                iIPExpTubes = iExpTubes
                SetExpectedTubesTCP()
                oTCPServer.SendData(sHead)

            End If
            ' The log entry is written after the reply in both branches, using the message that
            ' branch set.
            ShowTCP()
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)

        End Try


    End Sub
    ' Set number of expected tubes (we've go that info from IP)
    Private Sub SetExpectedTubesTCP()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(AddressOf SetExpectedTubesTCP))
            Else
                ' A count above the control's Maximum is ignored and the old value kept. With a
                ' Maximum of 96, 100 is dropped while 48 is applied. A count below Minimum makes
                ' the setter throw, which is traced.
                If numExpected1.Maximum >= iIPExpTubes Then
                    numExpected1.Value = iIPExpTubes
                End If

            End If
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)

        End Try
    End Sub
    ' get string status
    Private Sub oTCPServer_GotGetStringStatus() Handles oTCPServer.GotGetStringStatus
        Try
            ' Logs the command only; nothing is sent back from this handler.
            sTCPMessage = "Command: Send String Status"
            ShowTCP()
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try

    End Sub
    ' Got Hello, send somehting back 
    Private Sub oTCPServer_GotHello() Handles oTCPServer.GotHello
        Try
            sTCPMessage = "Command: Hello (compatibility mode)"
            ShowTCP()
            ' Replies with an empty string whatever EchoCommands is set to.
            oTCPServer.SendData("")

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    ' Get the last status
    Private Sub oTCPServer_GotLastStatus() Handles oTCPServer.GotLastStatus
        Try
            Dim sResponse As String
            ' send string status
            sTCPMessage = "Command: Send Status"
            ' Logs the command only; nothing is sent back from this handler.
            ShowTCP()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    ' Get the rack id
    Private Sub oTCPServer_GotSendBarcode(ByVal sGetRackID As String) Handles oTCPServer.GotSendBarcode
        Try


            sTCPMessage = "Command: Send Rack ID"
            ShowTCP()
            Dim sResponse As String = String.Empty
            If oTCPSettings.EchoCommands = True Then
                sResponse = oTCPSettings.cmdGetRackID
            End If
            ' The reply is the optional header followed by the rack ID label text as currently
            ' shown on the form.
            oTCPServer.SendData(sResponse & lblRackID1.Text)

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try

    End Sub
    ' Show the rack id received over TCP/IP
    Private Sub ShowIPRackID()

        Try
            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(AddressOf ShowIPRackID))
            Else

                ' The label and oCurrentRack.RackID get the same value from sIPRackID, and the log
                ' line is built from the label.
                lblRackID1.Text = sIPRackID
                oCurrentRack.RackID = sIPRackID
                sTCPMessage = "Command: Set Rack ID to: " & lblRackID1.Text
                ShowTCP()
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try

    End Sub

    ' Set Rack ID from TCP connection
    Private Sub oTCPServer_GotSetRackID(ByVal sRackID As String) Handles oTCPServer.GotSetRackID
        Try


            ' The new ID goes into the shared field before ShowIPRackID reads it. The
            ' acknowledgement is sent before the form and current rack are updated.
            sIPRackID = sRackID

            Dim sResponse As String = String.Empty
            If oTCPSettings.EchoCommands = True Then
                sResponse = oTCPSettings.cmdSetRackID
            End If

            oTCPServer.SendData(sResponse)

            ShowIPRackID()

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    ' start scan
    Private Sub oTCPServer_GotStartScan() Handles oTCPServer.GotStartScan
        Try


            sTCPMessage = "Command: Start Scan"

            ShowTCP()

            ' Respond to Start Scan command (eg).
            Dim sResponse As String = String.Empty
            ' Start Scan is acknowledged at once; the scan itself waits until timTCP_Tick sees
            ' blTCPStart, up to about 500 ms later.
            If oTCPSettings.EchoCommands = True Then
                sResponse = oTCPSettings.cmdStartScan
            End If
            oTCPServer.SendData(sResponse)
            blTCPStart = True
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    ' received an unknown command
    Private Sub oTCPServer_GotUnknownCommand(ByVal sCommand As String) Handles oTCPServer.GotUnknownCommand
        Try
            sTCPMessage = "Unknown Command:" & "'" & sCommand & "'"
            ShowTCP()
            Dim sResponse As String = String.Empty
            If oTCPSettings.EchoCommands = True Then
                sResponse = sCommand
            End If
            ' The reply is "?" plus the command text when echo is on, so "XYZ" becomes "?XYZ".
            ' With echo off the reply is just "?".
            oTCPServer.SendData("?" & sResponse)
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    ' Server started show my IP and port in the IP address box, to be sent to the QC/Authorisation station
    Private Sub ShowTCPStarted()
        Try


            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(AddressOf ShowTCPStarted))
            Else
                ' The address and port come from the fields set by oTCPServer_ServerStarted just
                ' before this helper was called.
                lblIPAddress.Text = sIPAddress
                lblIPPort.Text = sIPPort
                sTCPMessage = "Server Started"
                ShowTCP()
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try

    End Sub
    ' tcp server started
    Private Sub oTCPServer_ServerStarted(ByVal sIP As String, ByVal sPort As String) Handles oTCPServer.ServerStarted
        Try
            ' Stored in shared fields so ShowTCPStarted can read them once it is running on the UI
            ' thread.
            sIPAddress = sIP
            sIPPort = sPort
            ShowTCPStarted()

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    ' server stopped
    Private Sub oTCPServer_ServerStopped() Handles oTCPServer.ServerStopped
        Try

            sTCPMessage = "Server Stopped"

            ShowTCP()
            ' The labels show N/A while no server is running.
            lblIPAddress.Text = "N/A"
            lblIPPort.Text = "N/A"
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    ' timer triggered TCP server
    Private Sub timTCP_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timTCP.Tick
        Dim blGood As Boolean
        Try


            ' Tick runs on the UI thread, so the scan runs there rather than on the server thread.
            ' The flag is cleared first, so a Start Scan that arrives during the scan causes one
            ' more scan on a later tick. Several such starts collapse into one.
            If blTCPStart = True Then
                blTCPStart = False
                ShowStatus("Starting Scan")
                blGood = GetRackID()
                If blGood = True Then
                    ' The scan only runs when a rack ID was obtained.
                    Scan()
                End If

            End If

            If blTCPGetData = True Then
                blTCPGetData = False
                ' The export waits for this tick after GotExportData set the flag. RackData is
                ' filled from the latest results just before SendRack is called.
                oTCPSettings.RackData = oResults1.GetRack
                oTCPServer.SendRack()
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try
    End Sub
    '********************************************************************
    ' Print current DG to Printer
    '********************************************************************
    Private Sub PrintResults(ByRef dg As DataGridView, ByVal sRackIDToPrint As String)
        Dim oPrint As cPrintGrid
        Dim bres As Boolean
        Try

            ' A new cPrintGrid is used for each print. A False result is shown to the user, while
            ' exceptions are only traced.
            oPrint = New cPrintGrid
            With oPrint
                .Dg = dg
                .RackID = sRackIDToPrint
                bres = .PrintGrid

                If bres = False Then
                    MessageBox.Show("Failed to print results grid.", "Print", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End If
            End With
            oPrint = Nothing
            GC.Collect()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
        End Try


    End Sub
    '***********************************************************************************************
    ' Routine: PrintDocument1_PrintPage
    ' Description: Print the passed text to the printer, probably already perbeutified with tabs etc
    ' Created:	13th October 2010
    '**********************************************************************************************
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        Dim prText As String
        Dim drawFont As Font
        Dim drawBoxLimits As RectangleF
        ' ** this limits the area where the print can happen
        Dim drawBoxSize As SizeF
        ' ** this is the characters that will fit
        Dim intPos As Integer
        Dim intLines As Integer
        Dim stringFormat As StringFormat
        Dim prChar As Integer
        Dim intLen As Integer
        Try
            stringFormat = New StringFormat
            drawFont = New Font("Arial", 8)
            drawBoxLimits = New RectangleF(e.MarginBounds.Left, _
                        e.MarginBounds.Top, _
                        e.MarginBounds.Width, _
                        e.MarginBounds.Height)
            ' The measuring box is one line height shorter than the margin box, so each page's
            ' measured text leaves a line's height to spare when drawn into the full margins.
            drawBoxSize = New SizeF(e.MarginBounds.Width, e.MarginBounds.Height - drawFont.GetHeight(e.Graphics))
            ' Figure out the area of the Notes text box that can
            ' fit on one page
            stringFormat.Trimming = StringTrimming.None

            ' MeasureString returns in intPos how many characters of sPrint fit the box. If 3200
            ' of 5000 fit, this page draws the first 3200.
            e.Graphics.MeasureString(sPrint, drawFont, _
                           drawBoxSize, stringFormat, _
                           intPos, intLines)
            prText = sPrint.Substring(0, intPos)

            ' Draw that portion of the text
            e.Graphics.DrawString(prText, drawFont, _
               Brushes.Black, drawBoxLimits, stringFormat)
            drawFont.Dispose()
            stringFormat.Dispose()

            ' sPrint is consumed as pages print, so it must hold the full text before each print
            ' job. In the example above, the next page starts with the remaining 1800 characters.
            If intPos < sPrint.Length Then ' characters printed.
                ' Set the starting point for the next page
                sPrint = sPrint.Substring(intPos)
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString() & " Error is: " & ex.Message)
            ' On error the page ends with HasMorePages left at its default of False, so printing
            ' stops after this page.
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    Private Sub mnuPrint1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
