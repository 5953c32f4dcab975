Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnZoomDiscard = New System.Windows.Forms.ToolStripButton
        Me.mnuConfigDisableZoom = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.timFinished = New System.Windows.Forms.Timer(Me.components)
        Me.lblDecodeTime = New System.Windows.Forms.ToolStripStatusLabel
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.tabControl1 = New System.Windows.Forms.TabControl
        Me.TabRack1 = New System.Windows.Forms.TabPage
        Me.dgRack1 = New System.Windows.Forms.DataGridView
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnScan = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnFullScreenDecoding = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnShutDown = New System.Windows.Forms.ToolStripButton
        Me.ImageListBar = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.SystemToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExportCSV = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSystemScan = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuSystemShutdown = New System.Windows.Forms.ToolStripMenuItem
        Me.RackIDToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRackIDDate = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExportXL = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExportCOM = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExportXML = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSystemDecodeNormal = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSystemDecodeIntensive = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSystemMax = New System.Windows.Forms.ToolStripMenuItem
        Me.SplitMain = New System.Windows.Forms.SplitContainer
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer
        Me.SplitContainer4 = New System.Windows.Forms.SplitContainer
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.timLinear = New System.Windows.Forms.Timer(Me.components)
        Me.TCPIPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTCPIPConfig = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTCPIPEnable = New System.Windows.Forms.ToolStripMenuItem
        Me.timTCP = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        Me.Acquisition1 = New Atalasoft.Twain.Acquisition(Me.components)
        Me.mnuRackIDBefore = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuConfig = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuChooseDevice = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSetScanArea = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSearch = New System.Windows.Forms.ToolStripMenuItem
        Me.tabImageControl = New System.Windows.Forms.TabPage
        Me.pgImageControl = New System.Windows.Forms.PropertyGrid
        Me.tabCSV = New System.Windows.Forms.TabPage
        Me.pgCSV = New System.Windows.Forms.PropertyGrid
        Me.tabVP = New System.Windows.Forms.TabPage
        Me.pgVP = New System.Windows.Forms.PropertyGrid
        Me.tabXML = New System.Windows.Forms.TabPage
        Me.tabXL = New System.Windows.Forms.TabPage
        Me.tabCOM = New System.Windows.Forms.TabPage
        Me.tabTCPServer = New System.Windows.Forms.TabPage
        Me.tabTCPLog = New System.Windows.Forms.TabPage
        Me.pgXML = New System.Windows.Forms.PropertyGrid
        Me.pgXL = New System.Windows.Forms.PropertyGrid
        Me.pgCOM = New System.Windows.Forms.PropertyGrid
        Me.pgTCPIP = New System.Windows.Forms.PropertyGrid
        Me.SplitContainer11 = New System.Windows.Forms.SplitContainer
        Me.txtTCPLog = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.lblIPAddress = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblIPPort = New System.Windows.Forms.Label
        Me.mnuEnableActiveX = New System.Windows.Forms.ToolStripMenuItem
        Me.timRemotingServer = New System.Windows.Forms.Timer(Me.components)
        Me.tabActiveX = New System.Windows.Forms.TabPage
        Me.lstActiveX = New System.Windows.Forms.ListBox
        Me.btnDecodeType = New System.Windows.Forms.ToolStripButton
        Me.lblDecodeType = New System.Windows.Forms.ToolStripStatusLabel
        Me.ImageProToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.dgResults1 = New System.Windows.Forms.DataGridView
        Me.colName1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colData1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Label11 = New System.Windows.Forms.Label
        Me.lblExpdTubes = New System.Windows.Forms.Label
        Me.numExpected1 = New System.Windows.Forms.NumericUpDown
        Me.numRows1 = New System.Windows.Forms.NumericUpDown
        Me.cboRackSize1 = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.numCols1 = New System.Windows.Forms.NumericUpDown
        Me.mvSmart1 = New AxMVSmartControl.AxMVSmartControl
        Me.SplitContainer9 = New System.Windows.Forms.SplitContainer
        Me.SplitContainer10 = New System.Windows.Forms.SplitContainer
        Me.lblRackID1 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.Label1 = New System.Windows.Forms.Label
        Me.timWobble = New System.Windows.Forms.Timer(Me.components)
        Me.mnuRackIDAfter = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRackIDTCPIP = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRackIDFixed = New System.Windows.Forms.ToolStripMenuItem
        Me.txtRackIDFixed = New System.Windows.Forms.ToolStripTextBox
        Me.mnuExportVMCSV = New System.Windows.Forms.ToolStripMenuItem
        Me.tabVMXML = New System.Windows.Forms.TabPage
        Me.pgVMCSV = New System.Windows.Forms.PropertyGrid
        Me.mnuExportODBC = New System.Windows.Forms.ToolStripMenuItem
        Me.tabODBC = New System.Windows.Forms.TabPage
        Me.pgODBC = New System.Windows.Forms.PropertyGrid
        Me.mnuNoReadText = New System.Windows.Forms.ToolStripMenuItem
        Me.txtNoRead = New System.Windows.Forms.ToolStripTextBox
        Me.NoTubeTextToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.txtNoTube = New System.Windows.Forms.ToolStripTextBox
        Me.mnuStartMinimized = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuShow = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.mvSmartZoom = New AxMVSmartControl.AxMVSmartControl
        Me.timZoomCode = New System.Windows.Forms.Timer(Me.components)
        Me.panBlank = New System.Windows.Forms.Panel
        Me.picThermo = New System.Windows.Forms.PictureBox
        Me.imgScan = New System.Windows.Forms.ImageList(Me.components)
        Me.timButtons = New System.Windows.Forms.Timer(Me.components)
        Me.btnLogOut = New System.Windows.Forms.ToolStripButton
        Me.tabUsers = New System.Windows.Forms.TabPage
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.chkAdmin = New System.Windows.Forms.CheckBox
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.txtLastName = New System.Windows.Forms.TextBox
        Me.txtFirstName = New System.Windows.Forms.TextBox
        Me.btnAddAsNew = New System.Windows.Forms.Button
        Me.mnuUsers = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShowUsers = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblUser = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip
        Me.ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton
        Me.btnTableCols = New System.Windows.Forms.ToolStripMenuItem
        Me.btnTableRows = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.btnTableCopy = New System.Windows.Forms.ToolStripButton
        Me.btnTableCodesCopy = New System.Windows.Forms.ToolStripButton
        Me.btnTableCut = New System.Windows.Forms.ToolStripButton
        Me.btnTableSave = New System.Windows.Forms.ToolStripButton
        Me.btnTablePrint = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.btnTableSearch = New System.Windows.Forms.ToolStripButton
        Me.txtTableSearch = New System.Windows.Forms.ToolStripTextBox
        Me.txtResults1 = New System.Windows.Forms.TextBox
        Me.AutoLoginToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAutoLoginAdmin = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAutoLoginUser = New System.Windows.Forms.ToolStripMenuItem
        Me.picRemove = New System.Windows.Forms.PictureBox
        Me.picAdd = New System.Windows.Forms.PictureBox
        Me.btnZoomSkip = New System.Windows.Forms.ToolStripButton
        Me.btnZoomStop = New System.Windows.Forms.ToolStripButton
        Me.tabResults = New System.Windows.Forms.TabPage
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.SuspendLayout()
        Me.btnZoomDiscard.Name = "btnZoomDiscard"
        Me.mnuConfigDisableZoom.Name = "mnuConfigDisableZoom"
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.lblStatus.Name = "lblStatus"
        Me.lblDecodeTime.Name = "lblDecodeTime"
        Me.tabControl1.Name = "tabControl1"
        Me.TabRack1.Name = "TabRack1"
        Me.dgRack1.Name = "dgRack1"
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.btnScan.Name = "btnScan"
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.btnFullScreenDecoding.Name = "btnFullScreenDecoding"
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.btnShutDown.Name = "btnShutDown"
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.SystemToolStripMenuItem.Name = "SystemToolStripMenuItem"
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.mnuExportCSV.Name = "mnuExportCSV"
        Me.mnuSystemScan.Name = "mnuSystemScan"
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.mnuSystemShutdown.Name = "mnuSystemShutdown"
        Me.RackIDToolStripMenuItem.Name = "RackIDToolStripMenuItem"
        Me.mnuRackIDDate.Name = "mnuRackIDDate"
        Me.mnuExportXL.Name = "mnuExportXL"
        Me.mnuExportCOM.Name = "mnuExportCOM"
        Me.mnuExportXML.Name = "mnuExportXML"
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.mnuSystemDecodeNormal.Name = "mnuSystemDecodeNormal"
        Me.mnuSystemDecodeIntensive.Name = "mnuSystemDecodeIntensive"
        Me.mnuSystemMax.Name = "mnuSystemMax"
        Me.SplitMain.Name = "SplitMain"
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer4.Name = "SplitContainer4"
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.mnuAbout.Name = "mnuAbout"
        Me.TCPIPToolStripMenuItem.Name = "TCPIPToolStripMenuItem"
        Me.mnuTCPIPConfig.Name = "mnuTCPIPConfig"
        Me.mnuTCPIPEnable.Name = "mnuTCPIPEnable"
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.mnuRackIDBefore.Name = "mnuRackIDBefore"
        Me.mnuConfig.Name = "mnuConfig"
        Me.mnuChooseDevice.Name = "mnuChooseDevice"
        Me.mnuSetScanArea.Name = "mnuSetScanArea"
        Me.mnuSearch.Name = "mnuSearch"
        Me.tabImageControl.Name = "tabImageControl"
        Me.pgImageControl.Name = "pgImageControl"
        Me.tabCSV.Name = "tabCSV"
        Me.pgCSV.Name = "pgCSV"
        Me.tabVP.Name = "tabVP"
        Me.pgVP.Name = "pgVP"
        Me.tabXML.Name = "tabXML"
        Me.tabXL.Name = "tabXL"
        Me.tabCOM.Name = "tabCOM"
        Me.tabTCPServer.Name = "tabTCPServer"
        Me.tabTCPLog.Name = "tabTCPLog"
        Me.pgXML.Name = "pgXML"
        Me.pgXL.Name = "pgXL"
        Me.pgCOM.Name = "pgCOM"
        Me.pgTCPIP.Name = "pgTCPIP"
        Me.SplitContainer11.Name = "SplitContainer11"
        Me.txtTCPLog.Name = "txtTCPLog"
        Me.Label13.Name = "Label13"
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.Label14.Name = "Label14"
        Me.lblIPPort.Name = "lblIPPort"
        Me.mnuEnableActiveX.Name = "mnuEnableActiveX"
        Me.tabActiveX.Name = "tabActiveX"
        Me.lstActiveX.Name = "lstActiveX"
        Me.btnDecodeType.Name = "btnDecodeType"
        Me.lblDecodeType.Name = "lblDecodeType"
        Me.ImageProToolStripMenuItem.Name = "ImageProToolStripMenuItem"
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.dgResults1.Name = "dgResults1"
        Me.Label11.Name = "Label11"
        Me.lblExpdTubes.Name = "lblExpdTubes"
        Me.numExpected1.Name = "numExpected1"
        Me.numRows1.Name = "numRows1"
        Me.cboRackSize1.Name = "cboRackSize1"
        Me.Label10.Name = "Label10"
        Me.Label9.Name = "Label9"
        Me.numCols1.Name = "numCols1"
        Me.mvSmart1.Name = "mvSmart1"
        Me.SplitContainer9.Name = "SplitContainer9"
        Me.SplitContainer10.Name = "SplitContainer10"
        Me.lblRackID1.Name = "lblRackID1"
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.Label1.Name = "Label1"
        Me.mnuRackIDAfter.Name = "mnuRackIDAfter"
        Me.mnuRackIDTCPIP.Name = "mnuRackIDTCPIP"
        Me.mnuRackIDFixed.Name = "mnuRackIDFixed"
        Me.txtRackIDFixed.Name = "txtRackIDFixed"
        Me.mnuExportVMCSV.Name = "mnuExportVMCSV"
        Me.tabVMXML.Name = "tabVMXML"
        Me.pgVMCSV.Name = "pgVMCSV"
        Me.mnuExportODBC.Name = "mnuExportODBC"
        Me.tabODBC.Name = "tabODBC"
        Me.pgODBC.Name = "pgODBC"
        Me.mnuNoReadText.Name = "mnuNoReadText"
        Me.txtNoRead.Name = "txtNoRead"
        Me.NoTubeTextToolStripMenuItem.Name = "NoTubeTextToolStripMenuItem"
        Me.txtNoTube.Name = "txtNoTube"
        Me.mnuStartMinimized.Name = "mnuStartMinimized"
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.mnuShow.Name = "mnuShow"
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.mvSmartZoom.Name = "mvSmartZoom"
        Me.panBlank.Name = "panBlank"
        Me.picThermo.Name = "picThermo"
        Me.btnLogOut.Name = "btnLogOut"
        Me.tabUsers.Name = "tabUsers"
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.ListView1.Name = "ListView1"
        Me.Label5.Name = "Label5"
        Me.txtPassword.Name = "txtPassword"
        Me.Label4.Name = "Label4"
        Me.Label3.Name = "Label3"
        Me.Label2.Name = "Label2"
        Me.Label6.Name = "Label6"
        Me.btnSave.Name = "btnSave"
        Me.btnUpdate.Name = "btnUpdate"
        Me.chkAdmin.Name = "chkAdmin"
        Me.txtUserName.Name = "txtUserName"
        Me.txtLastName.Name = "txtLastName"
        Me.txtFirstName.Name = "txtFirstName"
        Me.btnAddAsNew.Name = "btnAddAsNew"
        Me.mnuUsers.Name = "mnuUsers"
        Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
        Me.mnuShowUsers.Name = "mnuShowUsers"
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.lblUser.Name = "lblUser"
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStripSplitButton1.Name = "ToolStripSplitButton1"
        Me.btnTableCols.Name = "btnTableCols"
        Me.btnTableRows.Name = "btnTableRows"
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.btnTableCopy.Name = "btnTableCopy"
        Me.btnTableCodesCopy.Name = "btnTableCodesCopy"
        Me.btnTableCut.Name = "btnTableCut"
        Me.btnTableSave.Name = "btnTableSave"
        Me.btnTablePrint.Name = "btnTablePrint"
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.btnTableSearch.Name = "btnTableSearch"
        Me.txtTableSearch.Name = "txtTableSearch"
        Me.txtResults1.Name = "txtResults1"
        Me.AutoLoginToolStripMenuItem.Name = "AutoLoginToolStripMenuItem"
        Me.mnuAutoLoginAdmin.Name = "mnuAutoLoginAdmin"
        Me.mnuAutoLoginUser.Name = "mnuAutoLoginUser"
        Me.picRemove.Name = "picRemove"
        Me.picAdd.Name = "picAdd"
        Me.btnZoomSkip.Name = "btnZoomSkip"
        Me.btnZoomStop.Name = "btnZoomStop"
        Me.tabResults.Name = "tabResults"
        Me.SystemToolStripMenuItem.Text = "&System"
        Me.mnuSystemScan.Text = "&Scan"
        Me.mnuSystemDecodeNormal.Text = "&Normal Decode"
        Me.mnuSystemDecodeIntensive.Text = "&Intensive Decode"
        Me.mnuSystemMax.Text = "&Full Screen Decoding"
        Me.mnuChooseDevice.Text = "Choose S&canner"
        Me.mnuSetScanArea.Text = "Set Scan &Area"
        Me.ToolStripMenuItem3.Text = "&Test Image"
        Me.mnuSystemShutdown.Text = "Shut&down"
        Me.ExportToolStripMenuItem.Text = "&Export"
        Me.mnuExportCSV.Text = "CSV"
        Me.mnuExportVMCSV.Text = "VM CSV"
        Me.mnuExportXML.Text = "XML"
        Me.mnuExportXL.Text = "Excel"
        Me.mnuExportCOM.Text = "Serial Port"
        Me.mnuExportODBC.Text = "ODBC Database"
        Me.RackIDToolStripMenuItem.Text = "&Rack ID"
        Me.mnuRackIDDate.Text = "Date and Time"
        Me.mnuRackIDBefore.Text = "Ask Before Scan"
        Me.mnuRackIDAfter.Text = "Ask After Decoding"
        Me.mnuRackIDFixed.Text = "Fixed Text"
        Me.mnuRackIDTCPIP.Text = "From TCP/IP"
        Me.TCPIPToolStripMenuItem.Text = "&TCP/IP"
        Me.mnuTCPIPEnable.Text = "Enable"
        Me.mnuTCPIPConfig.Text = "Configuration"
        Me.mnuEnableActiveX.Text = "Enable ActiveX"
        Me.mnuConfig.Text = "&Configuration"
        Me.ImageProToolStripMenuItem.Text = "Image Control"
        Me.mnuShowUsers.Text = "Users"
        Me.mnuConfigDisableZoom.Text = "Disable Zoom"
        Me.mnuNoReadText.Text = "No Read Text"
        Me.NoTubeTextToolStripMenuItem.Text = "No Tube Text"
        Me.mnuStartMinimized.Text = "Start Minimized"
        Me.AutoLoginToolStripMenuItem.Text = "Auto Login"
        Me.mnuAutoLoginAdmin.Text = "As Administrator"
        Me.mnuAutoLoginUser.Text = "As User"
        Me.ToolStripMenuItem1.Text = "&Results"
        Me.mnuSearch.Text = "&Search for a Tube"
        Me.ToolStripMenuItem2.Text = "&Print Grid"
        Me.HelpToolStripMenuItem.Text = "&Help"
        Me.mnuAbout.Text = "&About"
        Me.mnuShow.Text = "Hide"
        Me.RemoveToolStripMenuItem.Text = "Remove User"
        Me.btnScan.Text = "Scan"
        Me.btnDecodeType.Text = "Decode Type"
        Me.btnFullScreenDecoding.Text = "Full Screen"
        Me.btnZoomSkip.Text = "Skip"
        Me.btnZoomStop.Text = "Stop"
        Me.btnZoomDiscard.Text = "Discard"
        Me.btnLogOut.Text = "Log Out"
        Me.btnShutDown.Text = "Shutdown"
        Me.ToolStripLabel1.Text = "Rack ID:"
        Me.ToolStripSplitButton1.Text = "Order"
        Me.btnTableCols.Text = "Columns"
        Me.btnTableRows.Text = "Rows"
        Me.btnTableCopy.Text = "Copy"
        Me.btnTableCodesCopy.Text = "Copy Codes"
        Me.btnTableCut.Text = "Cut"
        Me.btnTableSave.Text = "Save"
        Me.btnTablePrint.Text = "Print"
        Me.btnTableSearch.Text = "Search"
        Me.ToolStripStatusLabel1.Text = "Status:"
        Me.lblStatus.Text = "Ready"
        Me.ToolStripStatusLabel2.Text = "User:"
        Me.lblDecodeType.Text = "Decode Type: Normal"
        Me.TabRack1.Text = "Rack 1"
        Me.tabResults.Text = "Results"
        Me.tabCSV.Text = "CSV"
        Me.tabVMXML.Text = "VM CSV"
        Me.tabXML.Text = "XML"
        Me.tabXL.Text = "Excel"
        Me.tabCOM.Text = "Serial Port"
        Me.tabODBC.Text = "ODBC"
        Me.tabTCPServer.Text = "TCP/IP Server"
        Me.tabTCPLog.Text = "TCP/IP Log"
        Me.tabActiveX.Text = "ActiveX"
        Me.tabImageControl.Text = "Image Control"
        Me.tabUsers.Text = "Users"
        Me.tabVP.Text = "VP"
        Me.Label1.Text = "Rack"
        Me.Label9.Text = "Rows"
        Me.Label10.Text = "Columns"
        Me.Label11.Text = "Expected Tubes"
        Me.Label13.Text = "IP Address:"
        Me.Label14.Text = "Port:"
        Me.lblIPAddress.Text = "N/A"
        Me.lblIPPort.Text = "N/A"
        Me.Label2.Text = "First Name"
        Me.Label3.Text = "Last Name"
        Me.Label4.Text = "User Name"
        Me.Label5.Text = "Password"
        Me.Label6.Text = "Users"
        Me.chkAdmin.Text = "Administrator"
        Me.btnAddAsNew.Text = "Add as New"
        Me.btnUpdate.Text = "Update"
        Me.btnSave.Text = "Save"
        Me.txtNoRead.Text = "No Read"
        Me.txtNoTube.Text = "No Tube"
        Me.txtRackIDFixed.Text = "Brimerel Rack"
        Me.ColumnHeader1.Text = "First Name"
        Me.ColumnHeader2.Text = "Last Name"
        Me.ColumnHeader3.Text = "User Name"
        Me.ColumnHeader4.Text = "Administrator"
        Me.ColumnHeader5.Text = "Password"
        Me.colName1.HeaderText = "Result"
        Me.colData1.HeaderText = "Value"
        Me.lblExpdTubes.Text = ""
        Me.mnuExportCSV.CheckOnClick = True
        Me.mnuExportVMCSV.CheckOnClick = True
        Me.mnuExportXL.CheckOnClick = True
        Me.mnuExportXML.CheckOnClick = True
        Me.mnuExportCOM.CheckOnClick = True
        Me.mnuExportODBC.CheckOnClick = True
        Me.mnuTCPIPEnable.CheckOnClick = True
        Me.mnuTCPIPConfig.CheckOnClick = True
        Me.mnuEnableActiveX.CheckOnClick = True
        Me.ImageProToolStripMenuItem.CheckOnClick = True
        Me.mnuShowUsers.CheckOnClick = True
        Me.mnuSystemDecodeNormal.CheckOnClick = True
        Me.mnuSystemDecodeIntensive.CheckOnClick = True
        Me.mnuStartMinimized.CheckOnClick = True
        Me.mnuConfigDisableZoom.CheckOnClick = True
        Me.btnTableCols.CheckOnClick = True
        Me.btnTableRows.CheckOnClick = True
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SystemToolStripMenuItem, Me.ExportToolStripMenuItem, Me.RackIDToolStripMenuItem, Me.TCPIPToolStripMenuItem, Me.mnuConfig, Me.ToolStripMenuItem1, Me.HelpToolStripMenuItem})
        Me.SystemToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSystemScan, Me.mnuSystemDecodeNormal, Me.mnuSystemDecodeIntensive, Me.mnuSystemMax, Me.mnuChooseDevice, Me.mnuSetScanArea, Me.ToolStripMenuItem3, Me.ToolStripSeparator3, Me.mnuSystemShutdown})
        Me.ExportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExportCSV, Me.mnuExportVMCSV, Me.mnuExportXML, Me.mnuExportXL, Me.mnuExportCOM, Me.mnuExportODBC})
        Me.RackIDToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRackIDDate, Me.mnuRackIDBefore, Me.mnuRackIDAfter, Me.mnuRackIDFixed, Me.mnuRackIDTCPIP})
        Me.mnuRackIDFixed.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.txtRackIDFixed})
        Me.TCPIPToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTCPIPEnable, Me.mnuTCPIPConfig, Me.mnuEnableActiveX})
        Me.mnuConfig.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImageProToolStripMenuItem, Me.mnuShowUsers, Me.mnuConfigDisableZoom, Me.mnuNoReadText, Me.NoTubeTextToolStripMenuItem, Me.mnuStartMinimized, Me.AutoLoginToolStripMenuItem})
        Me.mnuNoReadText.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.txtNoRead})
        Me.NoTubeTextToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.txtNoTube})
        Me.AutoLoginToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAutoLoginAdmin, Me.mnuAutoLoginUser})
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSearch, Me.ToolStripMenuItem2})
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAbout})
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnScan, Me.ToolStripSeparator1, Me.btnDecodeType, Me.btnFullScreenDecoding, Me.ToolStripSeparator2, Me.btnZoomSkip, Me.btnZoomStop, Me.btnZoomDiscard, Me.ToolStripLabel1, Me.lblRackID1, Me.btnLogOut, Me.btnShutDown})
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.lblStatus, Me.lblDecodeTime, Me.lblDecodeType, Me.ToolStripStatusLabel2, Me.lblUser})
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSplitButton1, Me.ToolStripSeparator5, Me.btnTableCopy, Me.btnTableCodesCopy, Me.btnTableCut, Me.btnTableSave, Me.btnTablePrint, Me.ToolStripSeparator6, Me.txtTableSearch, Me.btnTableSearch})
        Me.ToolStripSplitButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnTableCols, Me.btnTableRows})
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShow})
        Me.mnuUsers.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemoveToolStripMenuItem})
        '
        'Toolbar and status bar
        '
        Me.btnScan.ToolTipText = "Start Scan"
        Me.btnDecodeType.ToolTipText = "Normal Decode"
        Me.btnZoomSkip.Visible = False
        Me.btnZoomStop.Visible = False
        Me.btnZoomDiscard.Visible = False
        Me.ToolStrip3.Dock = System.Windows.Forms.DockStyle.Top
        Me.ImageListBar.ImageSize = New System.Drawing.Size(16, 16)
        For iImage As Integer = 0 To 3
            Me.ImageListBar.Images.Add(New System.Drawing.Bitmap(16, 16))
        Next
        Me.btnDecodeType.Image = Me.ImageListBar.Images(0)
        Me.btnFullScreenDecoding.Image = Me.ImageListBar.Images(2)
        Me.mnuSystemDecodeNormal.Checked = True
        Me.mnuRackIDDate.Checked = True
        Me.lblStatus.Spring = True
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Rack tab: the grid and rack size controls beside the decoding views
        '
        Me.SplitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitMain.SplitterDistance = 500
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer3.SplitterDistance = 320
        Me.SplitContainer4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer4.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.dgRack1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgRack1.AllowUserToAddRows = False
        Me.dgRack1.ReadOnly = True
        Me.dgRack1.DefaultCellStyle.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.dgRack1.DefaultCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.dgRack1.RowHeadersDefaultCellStyle.Font = Me.dgRack1.DefaultCellStyle.Font
        Me.dgRack1.RowHeadersDefaultCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.mvSmart1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mvSmartZoom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panBlank.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panBlank.Controls.Add(Me.picThermo)
        Me.SplitMain.Panel1.Controls.Add(Me.SplitContainer3)
        Me.SplitMain.Panel2.Controls.Add(Me.SplitContainer4)
        Me.SplitContainer3.Panel1.Controls.Add(Me.dgRack1)
        Me.SplitContainer4.Panel1.Controls.Add(Me.mvSmart1)
        Me.SplitContainer4.Panel1.Controls.Add(Me.panBlank)
        Me.SplitContainer4.Panel2.Controls.Add(Me.mvSmartZoom)
        Me.Label1.Location = New System.Drawing.Point(10, 12)
        Me.cboRackSize1.Location = New System.Drawing.Point(110, 9)
        Me.cboRackSize1.Size = New System.Drawing.Size(200, 21)
        Me.cboRackSize1.Items.AddRange(New Object() {"96 (12 x 8)", "48 (8 x 6)", "24 (6 x 4)", "Nunc 48 (12 x 8)"})
        Me.picAdd.Location = New System.Drawing.Point(316, 9)
        Me.picAdd.Size = New System.Drawing.Size(20, 20)
        Me.picAdd.BackColor = System.Drawing.Color.LightGreen
        Me.picAdd.Visible = False
        Me.picRemove.Location = New System.Drawing.Point(342, 9)
        Me.picRemove.Size = New System.Drawing.Size(20, 20)
        Me.picRemove.BackColor = System.Drawing.Color.LightCoral
        Me.picRemove.Visible = False
        Me.Label9.Location = New System.Drawing.Point(10, 42)
        Me.numRows1.Location = New System.Drawing.Point(110, 40)
        Me.numRows1.Minimum = 1
        Me.numRows1.Maximum = 26
        Me.numRows1.Value = 8
        Me.Label10.Location = New System.Drawing.Point(10, 72)
        Me.numCols1.Location = New System.Drawing.Point(110, 70)
        Me.numCols1.Minimum = 1
        Me.numCols1.Maximum = 99
        Me.numCols1.Value = 12
        Me.Label11.Location = New System.Drawing.Point(10, 102)
        Me.numExpected1.Location = New System.Drawing.Point(110, 100)
        Me.numExpected1.Maximum = 96
        Me.numExpected1.Value = 96
        Me.lblExpdTubes.Location = New System.Drawing.Point(240, 102)
        Me.SplitContainer3.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.cboRackSize1, Me.picAdd, Me.picRemove, Me.Label9, Me.numRows1, Me.Label10, Me.numCols1, Me.Label11, Me.numExpected1, Me.lblExpdTubes})
        Me.TabRack1.Controls.Add(Me.SplitMain)
        '
        'Results tab: the counts, then the results table and its tools
        '
        Me.colName1.Name = "colName1"
        Me.colData1.Name = "colData1"
        Me.dgResults1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName1, Me.colData1})
        Me.dgResults1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgResults1.AllowUserToAddRows = False
        Me.dgResults1.ReadOnly = True
        Me.dgResults1.RowHeadersVisible = False
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer1.SplitterDistance = 110
        Me.txtResults1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtResults1.Multiline = True
        Me.txtResults1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtResults1.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.SplitContainer1.Panel1.Controls.Add(Me.dgResults1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.txtResults1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ToolStrip3)
        Me.tabResults.Controls.Add(Me.SplitContainer1)
        '
        'Configuration tabs, each with its property grid
        '
        For Each oPage As System.Windows.Forms.TabPage In New System.Windows.Forms.TabPage() {Me.tabCSV, Me.tabVMXML, Me.tabXML, Me.tabXL, Me.tabCOM, Me.tabODBC, Me.tabImageControl, Me.tabVP}
            oPage.UseVisualStyleBackColor = True
        Next
        For Each oGrid As System.Windows.Forms.PropertyGrid In New System.Windows.Forms.PropertyGrid() {Me.pgCSV, Me.pgVMCSV, Me.pgXML, Me.pgXL, Me.pgCOM, Me.pgODBC, Me.pgImageControl, Me.pgVP, Me.pgTCPIP}
            oGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Next
        Me.tabCSV.Controls.Add(Me.pgCSV)
        Me.tabVMXML.Controls.Add(Me.pgVMCSV)
        Me.tabXML.Controls.Add(Me.pgXML)
        Me.tabXL.Controls.Add(Me.pgXL)
        Me.tabCOM.Controls.Add(Me.pgCOM)
        Me.tabODBC.Controls.Add(Me.pgODBC)
        Me.tabImageControl.Controls.Add(Me.pgImageControl)
        Me.tabVP.Controls.Add(Me.pgVP)
        Me.SplitContainer11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer11.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer11.SplitterDistance = 60
        Me.Label13.Location = New System.Drawing.Point(10, 10)
        Me.lblIPAddress.Location = New System.Drawing.Point(110, 10)
        Me.Label14.Location = New System.Drawing.Point(10, 35)
        Me.lblIPPort.Location = New System.Drawing.Point(110, 35)
        Me.SplitContainer11.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label13, Me.lblIPAddress, Me.Label14, Me.lblIPPort})
        Me.SplitContainer11.Panel2.Controls.Add(Me.pgTCPIP)
        Me.tabTCPServer.Controls.Add(Me.SplitContainer11)
        Me.txtTCPLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtTCPLog.Multiline = True
        Me.txtTCPLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tabTCPLog.Controls.Add(Me.txtTCPLog)
        Me.lstActiveX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabActiveX.Controls.Add(Me.lstActiveX)
        '
        'Users tab
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.SplitterDistance = 500
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.FullRowSelect = True
        Me.ListView1.MultiSelect = False
        Me.ListView1.ContextMenuStrip = Me.mnuUsers
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5})
        Me.SplitContainer2.Panel1.Controls.Add(Me.ListView1)
        Me.Label6.Location = New System.Drawing.Point(10, 10)
        Me.Label2.Location = New System.Drawing.Point(10, 40)
        Me.txtFirstName.Location = New System.Drawing.Point(110, 37)
        Me.Label3.Location = New System.Drawing.Point(10, 70)
        Me.txtLastName.Location = New System.Drawing.Point(110, 67)
        Me.Label4.Location = New System.Drawing.Point(10, 100)
        Me.txtUserName.Location = New System.Drawing.Point(110, 97)
        Me.Label5.Location = New System.Drawing.Point(10, 130)
        Me.txtPassword.Location = New System.Drawing.Point(110, 127)
        Me.txtPassword.UseSystemPasswordChar = True
        Me.chkAdmin.Location = New System.Drawing.Point(110, 157)
        Me.btnAddAsNew.Location = New System.Drawing.Point(10, 190)
        Me.btnUpdate.Location = New System.Drawing.Point(90, 190)
        Me.btnUpdate.Enabled = False
        Me.btnSave.Location = New System.Drawing.Point(170, 190)
        Me.SplitContainer2.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label6, Me.Label2, Me.txtFirstName, Me.Label3, Me.txtLastName, Me.Label4, Me.txtUserName, Me.Label5, Me.txtPassword, Me.chkAdmin, Me.btnAddAsNew, Me.btnUpdate, Me.btnSave})
        Me.tabUsers.Controls.Add(Me.SplitContainer2)
        '
        'tabControl1 holds every page; frmMain_Load removes all but the rack and results pages
        '
        Me.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabRack1, Me.tabResults, Me.tabCSV, Me.tabVMXML, Me.tabXML, Me.tabXL, Me.tabCOM, Me.tabODBC, Me.tabTCPServer, Me.tabTCPLog, Me.tabActiveX, Me.tabImageControl, Me.tabUsers, Me.tabVP})
        '
        'Tray icon
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = System.Drawing.SystemIcons.Application
        Me.NotifyIcon1.Text = "VisionMate SR"
        Me.NotifyIcon1.Visible = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1024, 700)
        Me.Controls.Add(Me.tabControl1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "VisionMate SR"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tabResults As System.Windows.Forms.TabPage
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon

End Class
