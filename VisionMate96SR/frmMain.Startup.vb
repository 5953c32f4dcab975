' Runs the main form's startup and login. The Load handler closes the splash form and strips the
' tab control down to the rack and results tabs. It loads settings, checks the scanner and dongle
' through WMI, prepares the hidden single-tube form, binds each settings object to its property
' grid and fills the rack list. It then shows or minimizes the window, flags the server as ready
' and logs in automatically or through a modal dialog. aTabs is the shared state: HideTabs(True)
' stores removed tabs there, and an administrator login puts them back.
Imports System.IO.Ports
Imports IVMControl
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Text
Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Private Variables "

#Region "Custom Rack Stuff"

#End Region

#End Region

#Region "Custom Messaging Code"

    ''' <summary>
    ''' Messages with the WM_USER value (&amp;H400) go only to BS, with their LParam, and are not
    ''' passed to the base form. All other messages get default handling.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Select Case m.Msg
            Case &H400
                BS.HandleReceivedMessage(m.LParam)
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

#End Region

#Region "Button Manager Stuff"



    ''' <summary>
    ''' Shows the string that BS raises through its StringOK event.
    ''' </summary>
    Private Sub BS_StringOK(ByVal Result As String) Handles BS.StringOK
        MessageBox.Show(Result)
    End Sub


#End Region

#Region "Initialisation Code"

    ''' <summary>
    ''' Creates the buttons folder if missing and deletes every .bmp in it. It then builds the
    ''' single-tube form hidden and off the taskbar and enables the buttons. If anything before the
    ''' form is created throws, oSingleTube stays unset and EnableButtons is skipped.
    ''' </summary>
    Private Sub ConfigureSingleTube()
        Try
            ' Remove all old single tube images
            Dim oDI As New IO.DirectoryInfo(sButtonsFolder)
            If Not oDI.Exists Then oDI.Create()
            Dim oFI() As IO.FileInfo
            Dim oFIData As IO.FileInfo
            oFI = oDI.GetFiles("*.bmp")

            For Each oFIData In oFI
                ' Each delete has its own Try, so one locked or undeletable bitmap does not stop
                ' the rest from being removed.
                Try
                    oFIData.Delete()
                Catch ex As Exception

                End Try
            Next
            oDI = Nothing
            oFI = Nothing

            oSingleTube = New fSingleTube

            oSingleTube.ShowInTaskbar = False
            oSingleTube.Visible = False
            EnableButtons(True)
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

#End Region

    Private Sub HideTabs(ByVal blLogout As Boolean)
        Try
            ' On logout aTabs restarts as a one-slot array whose index 0 stays Nothing, so saved
            ' tabs begin at index 1. For example, removing three tabs leaves four slots with slot
            ' 0 empty, which UserLoggedIn skips.
            If blLogout = True Then ReDim aTabs(0)
            tabControl1.SuspendLayout()
            ' Enumerates an array copy of the pages, because removing pages while enumerating the
            ' live TabPages collection would invalidate the loop.
            For Each oThisTab As TabPage In tabControl1.TabPages.Cast(Of TabPage).ToArray()
                If oThisTab.Name <> "TabRack1" AndAlso oThisTab.Name <> "tabResults" Then
                    ' Only a logout saves the removed tabs. With False, as at form load, the tabs
                    ' are removed without being kept in aTabs.
                    If blLogout = True Then
                        ' Save off the tab
                        ReDim Preserve aTabs(aTabs.GetUpperBound(0) + 1)
                        aTabs(aTabs.GetUpperBound(0)) = oThisTab
                    End If
                    tabControl1.TabPages.Remove(oThisTab)
                End If
            Next
            tabControl1.ResumeLayout()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub

#Region "Check Hardware Installed before we start processing"

    ''' <summary>
    ''' Returns True when a hardware problem was found, which is the reverse of a success flag. If
    ''' an exception escapes, it returns False, the same as "no problem".
    ''' </summary>
    Private Function CheckHardware() As Boolean
        Try
            Dim sbErrorBuilder As New StringBuilder
            Dim blError As Boolean = False
            Dim bPresent() As Boolean
            sbErrorBuilder.AppendLine("The following hardware errors were found:")

            ' CHECK VISIONMATE AVA6 SCANNER PRESENT
            bPresent = GetHardwarePresent("AVA6 Plus")
            ' bPresent(0) means a matching device exists and bPresent(1) means its WMI status is
            ' OK. A missing device is reported instead of, not as well as, an error state.
            If bPresent(0) = False Then
                ' Not Installed
                sbErrorBuilder.AppendLine("The Scanner is not installed.")
                blError = True
            ElseIf bPresent(1) = False Then
                sbErrorBuilder.AppendLine("The Scanner is in an error state")
                blError = True
            End If

            ' Check DK2 DONGLE Present
            bPresent = GetHardwarePresent("DK2usb DESkey")
            If bPresent(0) = False Then
                ' Not Installed
                sbErrorBuilder.AppendLine("The DONGLE is not installed.")
                blError = True
            ElseIf bPresent(1) = False Then
                sbErrorBuilder.AppendLine("The DONGLE is in an error  state")
                blError = True
            End If

            ' The closing advice is always appended but only appears when blError shows the
            ' message box.
            sbErrorBuilder.AppendLine("Visionmate SR must be shutdown and the hardware installed correctly before decoding!")

            If blError = True Then
                MessageBox.Show(sbErrorBuilder.ToString(), "Hardware Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            sbErrorBuilder = Nothing

            System.GC.Collect()

            Return blError
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Scans every Win32_PnPEntity for a Caption that contains sHardwareName, ignoring case. The
    ''' first match alone decides the result, because both status branches leave the loop. It
    ''' returns {found, statusOK}, and returns {False, False} when no device matches or WMI throws.
    ''' </summary>
    Private Function GetHardwarePresent(ByVal sHardwareName As String) As Boolean()
        Try
            Dim oObj As ManagementObject = Nothing
            Dim oMOS As ManagementObjectSearcher = Nothing
            Dim sCaption As String = String.Empty
            Dim sStatus As String = String.Empty
            Dim iDeviceID As Integer = -1
            Dim sDeviceID As String = String.Empty
            Dim sStatusArray() As Boolean = {False, False}
            oMOS = New ManagementObjectSearcher("SELECT * From Win32_PnPEntity")
            For Each oObj In oMOS.Get
                sCaption = CStr(oObj("Caption"))
                If InStr(sCaption, sHardwareName, CompareMethod.Text) > 0 Then
                    sStatusArray(0) = True
                    sStatus = CStr(oObj("Status"))
                    ' Only the exact status text "ok", in any case, sets the second flag. Any
                    ' other status leaves it False.
                    If sStatus.ToLower <> "ok" Then
                        Exit For
                    Else
                        sStatusArray(1) = True
                    End If
                    Exit For
                End If
            Next

            Return sStatusArray
        Catch ex As Exception
            Return New Boolean() {False, False}
        End Try

    End Function

#End Region

#Region "Load the form"

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The splash form is looked up by name among the open forms and is closed and disposed
            ' only if it is still open.
            Dim [oF] As Form = My.Application.OpenForms.Item("frmSplash")

            If [oF] IsNot Nothing Then
                [oF].Close()
                [oF].Dispose()
                [oF] = Nothing
                GC.Collect()
            End If

            HideTabs(False)

            If oTCPSettings IsNot Nothing Then
                ' Each settings object goes through GetProperties and is bound to its property
                ' grid only if it exists. A missing object leaves its grid empty.
                GetProperties(oTCPSettings, Nothing)
                pgTCPIP.SelectedObject = oTCPSettings
            End If
            GetSettings()

            ' CHECK THAT IF WE CAN INITIALISE THE CAMERA
            Dim blNotok As Object = CheckHardware()
            If blNotok Then
                oStatus.isInitialised = False
                oStatus.StringStatus = "Error"
                btnScan.Enabled = False
                mnuSystemScan.Enabled = False
            Else
                LoadDeviceNames()
                oStatus.isInitialised = True
                oStatus.StringStatus = "Ready"
                blNoScanner = False

            End If

            ' Runs whether or not the hardware check passed.
            ConfigureSingleTube() ' Sets oSingleTube to point to fSingleTube form
            If oImageControl IsNot Nothing Then
                GetProperties(oImageControl, Nothing)
                pgImageControl.SelectedObject = oImageControl
            End If

            If oCSVControl IsNot Nothing Then
                GetProperties(oCSVControl, Nothing)
                pgCSV.SelectedObject = oCSVControl
            End If

            If oVMCSV IsNot Nothing Then
                GetProperties(oVMCSV, Nothing)
                pgVMCSV.SelectedObject = oVMCSV
            End If

            If oXML IsNot Nothing Then
                GetProperties(oXML, Nothing)
                pgXML.SelectedObject = oXML
            End If

            If oXL IsNot Nothing Then
                GetProperties(oXL, Nothing)
                pgXL.SelectedObject = oXL
            End If

            If oCOM IsNot Nothing Then
                GetProperties(oCOM, Nothing)
                pgCOM.SelectedObject = oCOM
            End If

            If oODBC IsNot Nothing Then
                GetProperties(oODBC, Nothing)
                pgODBC.SelectedObject = oODBC
            End If

#Region "Rack Stuff"


            Try
                ' Rack names are added only when ReadCustomRacks reports success. The Finally
                ' block resumes the combo's layout even if reading throws.
                Dim blReadOK As Object = oCustRack.ReadCustomRacks()
                If blReadOK Then
                    ' Fill boxes...
                    cboRackSize1.SuspendLayout()

                    For Each sString As String In oCustRack.CustomRackNames
                        cboRackSize1.Items.Add(sString)
                    Next
                End If
            Catch ex As Exception
                Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            Finally
                cboRackSize1.ResumeLayout()
            End Try

            ' The expected-count limit becomes the rack's NumOfCodes. The RackSettings key is
            ' built from the combo's text after RackName is selected, so it depends on RackName
            ' being one of the listed items.
            If oCurrentRack IsNot Nothing Then
                GetProperties(oCurrentRack, "Rack1")
                numCols1.Value = oCurrentRack.NumCols
                numRows1.Value = oCurrentRack.NumRows
                numExpected1.Maximum = oCurrentRack.NumOfCodes

                cboRackSize1.SelectedItem = oCurrentRack.RackName
                GetProperties(oRackSettings, "RackSettings" & cboRackSize1.Text)
            End If

#End Region
            ResetGUI()

            ' mnuShow's caption is kept in step with the window state, because mnuShow_Click
            ' relies on that pairing.
            If mnuStartMinimized.Checked Then
                WindowState = FormWindowState.Minimized
                mnuShow.Text = "Show"
            Else
                ' Show the app
                Me.ResumeLayout()
                WindowState = FormWindowState.Maximized
                mnuShow.Text = "Hide"

                ShowInTaskbar = True
            End If

            ' Set only after the interface is fully laid out, so the server sees the UI as loaded,
            ' enabled and visible.
            If server IsNot Nothing Then
                server.pUILoaded = True
                server.pEnabled = True
                server.pVisible = True
                server.pDisconnecting = False
            End If

            If Not blNotok Then
                Try
                    Dim oFBBM As New cFBBM
                    Dim bOK As Boolean = oFBBM.SetupButtonManager
                    oFBBM = Nothing
                Catch ex As Exception
                    Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " Error is: " & ex.Message)
                End Try
            End If

            ' Auto-login as administrator takes precedence over auto-login as user. Otherwise the
            ' login dialog runs modally, and cancelling it exits the application through
            ' LoginCancelled.
            If mnuAutoLoginAdmin.Checked = True Then
                UserLoggedIn(1, "VisionMate Admin")
            ElseIf mnuAutoLoginUser.Checked = True Then
                UserLoggedIn(0, "VisionMate User")
            Else
                Dim oLF As New frmLogin
                AddHandler oLF.Login, AddressOf Me.UserLoggedIn
                AddHandler oLF.LoginCancelled, AddressOf Me.LoginCancelled
                oLF.ShowDialog()
                oLF.Dispose()
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub

#End Region

    Private Sub LoginCancelled()
        Try
            System.Windows.Forms.Application.Exit()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub

#Region "User logged in - check level of user and enable or disable capabilities appropriately"

    ''' <summary>
    ''' Level 0 calls HideNormalInterface(True). Level 1 calls it with False and re-adds every saved
    ''' tab. Any other level only updates the user label.
    ''' </summary>
    Private Sub UserLoggedIn(ByVal UserLevel As Integer, ByVal UserName As String)
        Try
            lblUser.Text = UserName
            If UserLevel = 0 Then
                ' 0 = Normal user
                HideNormalInterface(True)
            ElseIf UserLevel = 1 Then
                ' 1 = Administrator
                HideNormalInterface(False)
                If aTabs IsNot Nothing Then
                    ' Saved tabs are appended after the tabs still shown, in the order they were
                    ' removed. Empty slots such as index 0 are skipped.
                    For Each tb As TabPage In aTabs
                        If tb IsNot Nothing Then
                            tabControl1.TabPages.Add(tb)
                        End If
                    Next
                    ' Clearing aTabs stops a later administrator login from adding the same pages
                    ' a second time.
                    aTabs = Nothing
                End If
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

    End Sub

#End Region

#Region "Mainform handlers for single click of tray icon"

    ''' <summary>
    ''' ShowInTaskbar serves as the shown or hidden flag. Hiding minimizes the window and removes it
    ''' from the taskbar, and showing maximizes it and restores the taskbar entry.
    ''' </summary>
    Private Sub mnuShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuShow.Click
        Try
            If Not Me.ShowInTaskbar Then
                Me.WindowState = FormWindowState.Maximized
                Me.ResumeLayout()
                Me.ShowInTaskbar = True
                Me.mnuShow.Text = "Hide"
            Else
                Me.WindowState = FormWindowState.Minimized
                Me.mnuShow.Text = "Show"
                Me.ShowInTaskbar = False
                Me.SuspendLayout()
            End If
        Catch ex As Exception
            ' Unlike the other handlers, this one logs the method name, the current time and the
            ' full exception text.
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try

    End Sub

#End Region

End Class
