Imports VisionMate96_SR.modGlobal
Imports MVLinFilter
Imports MVZoom
Imports System
Imports System.Data.Odbc
Imports System.Management
Imports Microsoft.Win32
Imports System.Drawing.Image
Imports System.Drawing
Imports System.Runtime.Serialization.Formatters
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Reflection
Imports GemBox.Spreadsheet
Imports Atalasoft.Twain
Imports MVSmartControl
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports IVMControl
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Channels.Http
Imports System.Runtime.Remoting.Activation

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Menus"

    ''' <summary>
    ''' Runs when the small close window raises CloseMe during full-screen decoding. ShowMax sets
    ''' iMaxCurrentRack to 1 before showing that window, so case 1 is the path taken: mvSmart1's
    ''' full-screen interface is switched off and the close window is hidden again.
    ''' </summary>
    Private Sub fClose_CloseMe() Handles fClose.CloseMe
        Try
            Dim mvScanner As MVSmartControl.IMVSCFullScreen
            Dim mvSmart As AxMVSmartControl.AxMVSmartControl
            mvSmart = Nothing
            Select Case iMaxCurrentRack
                Case 1
                    mvSmart = mvSmart1
            End Select
            ' GetOcx gives the control's underlying object. The cast is to IMVSCFullScreen, the
            ' same interface ShowMax uses to turn full screen on.
            mvScanner = DirectCast(mvSmart.GetOcx, MVSmartControl.IMVSCFullScreen)
            If Not mvScanner Is Nothing Then
                mvScanner.FullScreen = False
                mvScanner = Nothing
                GC.Collect()
                fClose.Visible = False
            End If
            mvSmart = Nothing
            GC.Collect()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each of the five rack ID menu handlers passes its own clicked item to SetRackIDMethod. That
    ''' leaves that item as the only checked one of the five.
    ''' </summary>
    Private Sub mnuRackIDDateTime_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRackIDDate.Click

        Try
            SetRackIDMethod(DirectCast(sender, ToolStripMenuItem))
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try

    End Sub

    Private Sub mnuRackIDManual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRackIDBefore.Click

        Try
            SetRackIDMethod(DirectCast(sender, ToolStripMenuItem))
        Catch ex As Exception

            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try

    End Sub

    Private Sub mnuRackIDAfter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRackIDAfter.Click
        Try
            SetRackIDMethod(DirectCast(sender, ToolStripMenuItem))
        Catch ex As Exception

            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try
    End Sub

    Private Sub mnuRackIDFixed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRackIDFixed.Click

        Try
            SetRackIDMethod(DirectCast(sender, ToolStripMenuItem))
        Catch ex As Exception

            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try

    End Sub

    Private Sub mnuRackIDTCPIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRackIDTCPIP.Click
        Try
            SetRackIDMethod(DirectCast(sender, ToolStripMenuItem))
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Clears all five rack ID items, then checks the one passed in, so they behave as a
    ''' single-choice group. GetSettings calls this at load with the stored choice. SaveSettings
    ''' later writes each item's Checked state back into its own setting.
    ''' </summary>
    Private Sub SetRackIDMethod(ByVal mnuRack As System.Windows.Forms.ToolStripMenuItem)
        Try
            mnuRackIDAfter.Checked = False
            mnuRackIDBefore.Checked = False
            mnuRackIDDate.Checked = False
            mnuRackIDFixed.Checked = False
            mnuRackIDTCPIP.Checked = False
            ' This is set after the five clears, so the item passed in stays checked even though
            ' it is one of the items just cleared.
            mnuRack.Checked = True
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the Choose Device submenu with one CheckOnClick item per TWAIN device, each routed to
    ''' OnDeviceClick. The device whose product name equals oScanner.ScannerName becomes device and
    ''' its item is checked. GetSettings loads that name through GetProperties. The chosen device is
    ''' then opened; a failed open logs, shows a message and returns.
    ''' </summary>
    Private Sub LoadDeviceNames()
        If Acquisition1.SystemHasTwain Then

            ' With no devices attached, this returns before Devices.Default is read. The submenu
            ' stays empty and device is left as it was.
            If Acquisition1.Devices.Count = 0 Then
                Return
            End If

            ' The default device's name is taken before the loop so the fallback after the loop
            ' can look it up by name.
            Dim sDefaultScanner As String = Acquisition1.Devices.Default.Identity.ProductName
            Try
                For Each d As Atalasoft.Twain.Device In Acquisition1.Devices
                    Dim mnuScanner As New ToolStripMenuItem(d.Identity.ProductName, Nothing, AddressOf OnDeviceClick)
                    mnuScanner.CheckOnClick = True
                    ' If two devices report the same product name, both items end up checked and
                    ' the later device is the one kept in device.
                    If d.Identity.ProductName = oScanner.ScannerName Then
                        device = d
                        mnuScanner.Checked = True
                    End If
                    Console.WriteLine(d.Identity.ProductName)
                    mnuChooseDevice.DropDownItems.Add(mnuScanner)
                Next
            Catch ex As Exception
                Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            End Try
            ' A stored name that matches no attached scanner falls back to the default one.
            If device Is Nothing Then device = Acquisition1.Devices.GetDevice(sDefaultScanner)
            ' The device is opened once here. Acquisition1_ImageAcquired closes it after each
            ' image it receives.
            Try
                device.Open()
            Catch ex As Exception
                Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
                MessageBox.Show("The scanner does not appear to be connected.  Please connect the scanner and restart the software" & vbCrLf & "This application will now close.", "Contact Scanner Failed")
                Return
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Switches scanners from the submenu. The open device is closed, the one named by the clicked
    ''' item's text is looked up, and that name is stored in oScanner. SaveSettings persists the
    ''' name through SaveProperties. The newly chosen device is not opened here.
    ''' </summary>
    Private Sub OnDeviceClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Not TypeOf sender Is ToolStripMenuItem Then
                Return
            End If

            ' Only a device whose state is beyond Unacquired is closed, so an unopened device is
            ' left alone.
            If device.State > DeviceState.Unacquired Then
                device.Close()
            End If
            device = Acquisition1.Devices.GetDevice(DirectCast(sender, ToolStripMenuItem).Text)
            oScanner.ScannerName = DirectCast(sender, ToolStripMenuItem).Text

            ' Every item is unchecked first, including the one CheckOnClick just toggled. The
            ' clicked item is then checked on its own.
            For Each mnu As ToolStripMenuItem In mnuChooseDevice.DropDownItems
                mnu.Checked = False

            Next
            DirectCast(sender, ToolStripMenuItem).Checked = True
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the scan-area dialog for the current rack and passes it the rows, columns and rack
    ''' type name. The dialog is rebuilt if it has been disposed. The current rack area is kept
    ''' first so that any answer other than Yes can restore it.
    ''' </summary>
    Private Sub mnuSetScanArea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSetScanArea.Click
        Try
            Dim dr As DialogResult

            If fSetScanArea.IsDisposed Then
                fSetScanArea = New frmSetScanArea
            End If

            fSetScanArea.iRows = Convert.ToInt32(numRows1.Value)
            fSetScanArea.iCols = Convert.ToInt32(numCols1.Value)
            fSetScanArea.sRackType = cboRackSize1.Text
            Dim rKept As RectangleF = GetImageSize()
            dr = fSetScanArea.ShowDialog()
            ' On Yes, the rack settings are saved under "RackSettings" plus the rack name and then
            ' read back from that key. blNeedToUnLoad is set so the change is picked up later.
            If dr = DialogResult.Yes Then
                SaveProperties(oRackSettings, "RackSettings" & cboRackSize1.Text)
                GetProperties(oRackSettings, "RackSettings" & cboRackSize1.Text)
                blNeedToUnLoad = True
            Else
                ' Discarded: the area dragged in the dialog is put back as it was.
                With oRackSettings
                    .R1Left = rKept.Left
                    .R1Top = rKept.Top
                    .R1Width = rKept.Width
                    .R1Height = rKept.Height
                End With
            End If
            fSetScanArea.Close()
            ' Cleared so that images reaching Acquisition1_ImageAcquired go to decoding again, not
            ' to setup.bmp and the dialog.
            blSettingScanArea = False
        Catch ex As System.Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            MessageBox.Show("Failed to save Rack Settings: " & ex.Message)
        End Try

    End Sub
#End Region

#Region "Search Box"
    ''' <summary>
    ''' Each click builds a new search window, passing this form to it. TopMost keeps that window
    ''' above the main form.
    ''' </summary>
    Private Sub mnuSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSearch.Click
        Try
            fSearch = New frmSearch(Me)
            fSearch.TopMost = True
            fSearch.Show()
        Catch ex As System.Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub
#End Region

#Region "Rack Control Functions"
    ''' <summary>
    ''' Pushes the row count into oCurrentRack. numExpected1's Maximum is then set before its Value,
    ''' because NumericUpDown throws when Value is above Maximum. Any row change therefore resets
    ''' the expected tubes to NumOfCodes. For that reason GetSettings sets rows and columns first
    ''' and the stored expected count last.
    ''' </summary>
    Private Sub numRows1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numRows1.ValueChanged
        Try
            oCurrentRack.NumRows = Convert.ToInt32(numRows1.Value)
            Dim tI As Int32 = oCurrentRack.NumOfCodes
            numExpected1.Maximum = tI
            numExpected1.Value = tI
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Does the same as the row handler, for the column count.
    ''' </summary>
    Private Sub numCols1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numCols1.ValueChanged
        Try
            oCurrentRack.NumCols = Convert.ToInt32(numCols1.Value)
            Dim tI As Int32 = oCurrentRack.NumOfCodes
            numExpected1.Maximum = tI
            numExpected1.Value = tI
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Sets the rack layout from the chosen rack type. Each numCols1 and numRows1 assignment fires
    ''' its handler, which resets the expected count to NumOfCodes, so numExpected1 is written last.
    ''' Index 3, for example, gives 12 columns, 8 rows and 48 expected tubes, not 96. Any later
    ''' index is looked up by name in oCustRack.
    ''' </summary>
    Private Sub cboRackSize1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRackSize1.SelectedIndexChanged
        Try
            Dim tempObj As Object
            oCurrentRack.RackName = cboRackSize1.Text

            Select Case cboRackSize1.SelectedIndex
                Case 0  '   Set from the 0th value
                    numCols1.Value = 12
                    numRows1.Value = 8
                    numExpected1.Value = 96
                    picRemove.Visible = False
                Case 1  '   Set from the 1th value
                    numCols1.Value = 8
                    numRows1.Value = 6
                    numExpected1.Value = 48
                    picRemove.Visible = False
                Case 2  '   Set from the 2th value
                    numCols1.Value = 6
                    numRows1.Value = 4
                    numExpected1.Value = 24
                    picRemove.Visible = False
                Case 3  '   Set from the 3th value
                    numCols1.Value = 12
                    numRows1.Value = 8
                    numExpected1.Value = 48
                    picRemove.Visible = False
                Case Else   '   Custom rack
                    Try
                        ' If the name is not found, the index is -1 and the current rows and
                        ' columns are kept.
                        Dim temp As Integer = oCustRack.GetIndexByName(cboRackSize1.SelectedItem)
                        If temp > -1 Then
                            numRows1.Value = oCustRack.RackRow(temp)
                            numCols1.Value = oCustRack.RackCol(temp)
                        End If
                        picAdd.Visible = False
                        ' The remove icon shows for custom racks only while the menu strip is
                        ' visible.
                        picRemove.Visible = MenuStrip1.Visible
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
            End Select
            If Not oRackSettings Is Nothing Then

                ' This tries to load the scan area stored for this rack's name. A False result
                ' means none was stored, and defaults are used instead.
                tempObj = GetProperties(oRackSettings, "RackSettings" & cboRackSize1.Text)
                If Not tempObj Then
                    oRackSettings = New cRackSettings
                    ' Only indexes 1 and 3 get default areas, in inches (see GetImageSize). The
                    ' other rack types keep a new cRackSettings with its own initial values.
                    Select Case cboRackSize1.SelectedIndex
                        Case 1
                            With oRackSettings
                                .R1Left = 0.72
                                .R1Top = 1.29
                                .R1Width = 3.12
                                .R1Height = 4.25
                            End With

                        Case 3
                            With oRackSettings
                                .R1Left = 0.83
                                .R1Top = 1.26
                                .R1Width = 2.91
                                .R1Height = 4.33
                            End With

                    End Select
                End If
                ' This is set whether the settings were loaded or defaulted, so the rack change is
                ' always taken up later.
                blNeedToUnLoad = True
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' The value is stored in oCurrentRack; DecodeImage copies it into oCallback.ExpectedTubes.
    ''' </summary>
    Private Sub numExpected1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numExpected1.ValueChanged
        Try
            oCurrentRack.ExpectedTubes = Convert.ToInt32(numExpected1.Value)
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shares the client height, minus the header, among the rows. Dividing by rows plus 0.05 keeps
    ''' the total just under the space. For example, a height of 430, a header of 30 and 8 rows give
    ''' 400 / 8.05 = 49.69, which CInt rounds to 50.
    ''' </summary>
    Private Sub dgRack1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgRack1.Resize
        Try
            With dgRack1
                If .Rows.Count < 1 Then
                    Return
                End If
                Dim rowsSize As System.Drawing.Size = .ClientSize
                For Each row As DataGridViewRow In .Rows
                    row.Height = CInt((rowsSize.Height - .ColumnHeadersHeight) / (.Rows.Count + 0.05))
                Next
            End With
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "VisionMate2 Remoting"
    ''' <summary>
    ''' Unregisters the server channel VMHS (port 8000) and the client channel VMHS1 created in
    ''' Init, and stops once both are found. RegisteredChannels returns an array, so unregistering
    ''' inside the loop does not change what is being iterated.
    ''' </summary>
    Public Sub StopRemotingServer()
        Try

            Dim channels As IChannel() = ChannelServices.RegisteredChannels
            Dim found As Boolean = False
            Dim channel As IChannel
            Dim count As Integer = 0
            For Each channel In channels
                If channel.ChannelName = "VMHS" Then
                    ChannelServices.UnregisterChannel(channel)
                    count += 1
                    If count = 2 Then Exit For
                ElseIf channel.ChannelName = "VMHS1" Then
                    ChannelServices.UnregisterChannel(channel)
                    count += 1
                    If count = 2 Then Exit For
                End If
            Next
            channels = Nothing
            channel = Nothing
            GC.Collect()
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Registers a TCP server channel named VMHS on port 8000 with binary formatting.
    ''' IpInjectorSinkProvider is chained after the formatter in the server sink chain.
    ''' rejectRemoteRequests limits the channel to requests from this machine. VMControl is
    ''' published as a singleton at the URI VMHS. Init then connects back to that singleton, so it
    ''' must run after this registration.
    ''' </summary>
    Public Sub StartRemotingServer()
        Try
            Dim serverProv As New BinaryServerFormatterSinkProvider()
            Dim clientProv As New BinaryClientFormatterSinkProvider()
            Dim props As IDictionary = New Hashtable()
            Dim injectorProvider As New IpInjectorSinkProvider()
            Dim channels As IChannel() = ChannelServices.RegisteredChannels
            Dim channel As IChannel
            Dim found As Boolean = False

            ' Full is the level that lets the remoting formatter carry delegates and object
            ' references. Init relies on that when it attaches ReceiveLibCall to the server's
            ' LibCalled event.
            serverProv.TypeFilterLevel = TypeFilterLevel.Full
            props("port") = "8000"
            props("name") = "VMHS"
            props("rejectRemoteRequests") = True
            serverProv.Next = injectorProvider

            For Each channel In channels
                ' Registering a second channel with the same name throws. This check lets ActiveX
                ' be turned off and on again: unchecking the menu never unregisters the channels.
                If channel.ChannelName = props("name") Then
                    found = True
                    Exit For
                End If
            Next
            channels = Nothing
            channel = Nothing
            GC.Collect()

            If Not found Then
                Dim vmChan As New TcpChannel(props, clientProv, serverProv)
                'Register the channel to the system
                ChannelServices.RegisterChannel(vmChan, Type.GetType("Mono.Runtime") Is Nothing)
                RemotingConfiguration.RegisterWellKnownServiceType(GetType(VMControl.VMControl), "VMHS", WellKnownObjectMode.Singleton)
            End If
            Init()

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & " Error is: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Registers the client channel VMHS1 with port 0, which lets the system choose a free port.
    ''' The server needs that port to call back into this form when LibCalled is raised. A proxy for
    ''' IVMControl at the local VMHS URI is then stored in server. ShowResults and the menu handler
    ''' use this proxy.
    ''' </summary>
    Private Sub Init()
        Dim vmhs As TcpChannel
        Dim clientProv As New BinaryClientFormatterSinkProvider()
        Dim serverProv As New BinaryServerFormatterSinkProvider()
        Dim props As IDictionary = New Hashtable()
        serverProv.TypeFilterLevel = TypeFilterLevel.Full

        props("port") = 0
        props("name") = "VMHS1"
        props("rejectRemoteRequests") = True

        Try

            Dim channels As IChannel() = ChannelServices.RegisteredChannels
            Dim channel As IChannel
            Dim found As Boolean = False

            For Each channel In channels
                If channel.ChannelName = props("name") Then
                    found = True
                    Exit For
                End If
            Next
            channels = Nothing
            channel = Nothing
            GC.Collect()

            If Not found Then
                vmhs = New TcpChannel(props, clientProv, serverProv)
                ChannelServices.RegisterChannel(vmhs, Type.GetType("Mono.Runtime") Is Nothing)
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & " Error is: " & ex.Message)
        End Try
        Try
            server = DirectCast(Activator.GetObject(GetType(IVMControl.IVMControl), "tcp://localhost:8000/VMHS"), IVMControl.IVMControl)
            If server Is Nothing Then
                MsgBox("Server does not exist")
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & " Error is: " & ex.Message)
        End Try
        ' This sits outside both Try blocks, so a failure here surfaces in StartRemotingServer's
        ' Catch.
        AddHandler server.LibCalled, AddressOf ReceiveLibCall
    End Sub

    ''' <summary>
    ''' OneWay means the server does not wait for this method to finish when it raises LibCalled.
    ''' The call arrives on a remoting thread. The message is parked in sRemoteMessage because the
    ''' MethodInvoker that ShowRemoteMessage uses takes no arguments.
    ''' </summary>
    <System.Runtime.Remoting.Messaging.OneWay()> _
    Public Sub ReceiveLibCall(ByVal message As String)
        Try
            sRemoteMessage = message
            ShowRemoteMessage()

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & " Error is: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Re-enters itself on the UI thread through the synchronous Invoke. Read and ShutDown only set
    ''' flags, which timRemotingServer acts on. LoadUI, SaveImages and Disconnect are accepted with
    ''' no action. Any other message is treated as a prefixed command, and the text after the prefix
    ''' is what gets listed.
    ''' </summary>
    Private Sub ShowRemoteMessage()
        Dim bKnown As Boolean
        Dim sReceived As String
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ShowRemoteMessage))
        Else

            Try
                bKnown = True
                'Are we told to read in, scan?
                Select Case sRemoteMessage
                    Case "Read"
                        blRemotingStart = True
                    Case "LoadUI"
                    Case "SaveImages"
                    Case "ShutDown"
                        blRemotingShutdown = True
                    Case "Disconnect"
                    Case Else
                        bKnown = False
                End Select

                'Is this a less common message
                If Not bKnown Then
                    'Enabled
                    'NumberExpected
                    sReceived = String.Empty
                    ' A message with none of the three prefixes leaves sReceived empty, so an
                    ' empty line is added to the list.
                    If sRemoteMessage.StartsWith("Enabled") Then
                        ' Replace removes every occurrence of the word, not only the leading one.
                        sReceived = sRemoteMessage.Replace("Enabled", String.Empty)
                    ElseIf sRemoteMessage.StartsWith("NumberExpected") Then
                        sReceived = sRemoteMessage.Replace("NumberExpected", String.Empty)
                        Try
                            If IsNumeric(sReceived) Then
                                ' "NumberExpected-1" fills the rack: with 8 rows and 12 columns,
                                ' the expected count becomes 96.
                                If sReceived = "-1" Then
                                    numExpected1.Value = numRows1.Value * (numCols1.Value)

                                ElseIf CInt(sReceived) <= numExpected1.Maximum Then
                                    numExpected1.Value = CDec(sReceived)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    ElseIf sRemoteMessage.StartsWith("Visible") Then
                        sReceived = sRemoteMessage.Replace("Visible", String.Empty)
                        ' Only the exact text "True" maximizes the window; any other suffix
                        ' minimizes it.
                        If sReceived = "True" Then
                            Me.WindowState = FormWindowState.Maximized
                        Else
                            Me.WindowState = FormWindowState.Minimized
                        End If
                    End If
                    'Now, Possibly do something with what was received
                    lstActiveX.Items.Add(sReceived)
                Else
                    lstActiveX.Items.Add(sRemoteMessage)
                End If

            Catch ex As Exception
                Trace.TraceError(MethodBase.GetCurrentMethod.Name & " Error is: " & ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Checking starts remoting, tells the server it is no longer disconnecting and starts the 500
    ''' ms poll of the remote flags. It also adds the ActiveX tab once. Unchecking flags the
    ''' disconnect, unsubscribes from LibCalled, stops polling, drops the proxy and removes the tab.
    ''' The channels stay registered after unchecking.
    ''' </summary>
    Private Sub mnuActiveXEnable_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEnableActiveX.CheckStateChanged
        Try

            If mnuEnableActiveX.Checked = True Then
                'Start
                Call StartRemotingServer()
                server.pDisconnecting = False
                timRemotingServer.Interval = 500
                timRemotingServer.Enabled = True
                If tabControl1.TabPages.IndexOf(tabActiveX) = -1 Then
                    tabControl1.TabPages.Add(tabActiveX)
                End If
            Else
                If Not server Is Nothing Then
                    server.pDisconnecting = True
                    RemoveHandler server.LibCalled, AddressOf ReceiveLibCall
                End If
                'Shut down
                timRemotingServer.Enabled = False
                server = Nothing
                GC.Collect()
                If tabControl1.TabPages.IndexOf(tabActiveX) > -1 Then
                    tabControl1.TabPages.Remove(tabActiveX)
                End If
            End If
        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Acts on the flags set by ShowRemoteMessage. blRemotingStart is cleared before anything else,
    ''' so one Read message starts at most one scan, and only when GetRackID returns True. While
    ''' blRemotingShutdown is set, each tick asks the form to close.
    ''' </summary>
    Private Sub timRemotingServer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timRemotingServer.Tick
        Dim blFoundRack As Boolean
        Try
            If blRemotingStart Then
                blRemotingStart = False
                'Scan the rack here
                ShowStatus("Starting Scan")
                blFoundRack = GetRackID()
                If blFoundRack Then
                    Scan()
                End If
            End If
            If blRemotingShutdown Then
                Me.Close()
            End If

        Catch ex As Exception
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies aRack1 into an array sized from oCurrentRack, with the row index reversed. With 8
    ''' rows, output (x,0) takes aRack1(x,7) and output (x,7) takes aRack1(x,0). The exports and
    ''' server.p2DData both receive this layout.
    ''' </summary>
    Private Function GetRemoting2DData() As String(,)
        Dim ret As String(,)

        Try
            Dim retTemp As String(,)
            With oCurrentRack
                Dim x As Integer = 0
                Dim y As Integer = 0
                Dim ncols As Integer = .NumCols
                Dim nrows As Integer = .NumRows
                retTemp = New String(ncols - 1, nrows - 1) {}

                For x = 0 To ncols - 1
                    For y = 0 To nrows - 1
                        retTemp(x, y) = aRack1(x, nrows - 1 - y)
                    Next y
                Next x
                ret = retTemp
            End With

        Catch ex As Exception
            ' If aRack1 is missing or smaller than the rack's size, the error is logged and
            ' Nothing is returned.
            Trace.TraceError(MethodBase.GetCurrentMethod.Name & " Error is: " & ex.Message)
            ret = Nothing
        End Try
        Return ret
    End Function
#End Region
End Class
