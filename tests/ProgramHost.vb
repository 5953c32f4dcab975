Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program as its start does (its entry point, on a thread of its own), answers its
''' message boxes and lets a test act on its forms on their own thread.
''' </summary>
Public NotInheritable Class ProgramHost
    Implements IDisposable

    Public Shared ReadOnly AppFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "/Brimerel/VisionMate SR"

    ''' <summary>The texts of the message boxes answered so far.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The answer to the next Yes/No questions.</summary>
    Public Answer As DialogResult = DialogResult.Yes

    Private ReadOnly oThread As Thread
    Private ReadOnly oWatcher As Thread
    Private blStop As Boolean
    Private ReadOnly aEarlierForms As Form()
    ''' <summary>The main window StartAsAdmin found; Mono's open-forms list loses it when its taskbar setting changes.</summary>
    Private oStartedMain As frmMain

    ''' <summary>
    ''' Starts as a new process would, with empty Config, Images and Buttons folders unless blKeepSettings.
    ''' </summary>
    Public Sub New(Optional ByVal blKeepSettings As Boolean = False)
        aEarlierForms = OpenForms()
        modGlobal.oStatus = New cStatus
        modGlobal.oTCPSettings = New TCPCommands
        modGlobal.oImageControl = New cImageControl
        modGlobal.oRackSettings = New cRackSettings
        modGlobal.oScanner = New cRackSettings
        If Not blKeepSettings Then
            For Each sFolder As String In {"Config", "Images", "Buttons"}
                If Directory.Exists(AppFolder & "/" & sFolder) Then Directory.Delete(AppFolder & "/" & sFolder, True)
            Next
        End If
        oThread = New Thread(Sub() GetType(frmMain).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}}))
        oThread.SetApartmentState(ApartmentState.STA)
        oThread.IsBackground = True
        oThread.Start()
        oWatcher = New Thread(AddressOf AnswerMessageBoxes)
        oWatcher.IsBackground = True
        oWatcher.Start()
    End Sub

    Private Shared Function OpenForms() As Form()
        Try
            Return Application.OpenForms.Cast(Of Form).ToArray()
        Catch ex As InvalidOperationException
            Return New Form() {}
        End Try
    End Function

    Private Sub AnswerMessageBoxes()
        Do Until blStop
            For Each oForm As Form In OpenForms()
                If oForm.GetType.Name = "MessageBoxForm" AndAlso oForm.Visible Then
                    Dim sText As String = CStr(oForm.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(oForm))
                    Dim oButtons As Object = oForm.GetType.GetField("msgbox_buttons", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(oForm)
                    Dim eResult As DialogResult = If(CType(oButtons, MessageBoxButtons) = MessageBoxButtons.YesNo, Answer, DialogResult.OK)
                    SyncLock Messages
                        Messages.Add(sText)
                    End SyncLock
                    Try
                        oForm.Invoke(Sub() oForm.DialogResult = eResult)
                    Catch ex As Exception
                    End Try
                End If
            Next
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Waits for an open, visible form of the type.</summary>
    Public Function WaitForm(Of T As Form)(Optional ByVal iTimeout As Integer = 60000) As T
        Dim dtEnd As Date = Now.AddMilliseconds(iTimeout)
        Do While Now < dtEnd
            Dim oForm As T = OpenForms().Except(aEarlierForms).OfType(Of T).FirstOrDefault(Function(f) f.Visible)
            If oForm IsNot Nothing Then Return oForm
            Thread.Sleep(100)
        Loop
        Throw New TimeoutException(GetType(T).Name & " was not shown")
    End Function

    ''' <summary>Waits until the condition, read on the form's thread, holds.</summary>
    Public Shared Sub WaitUntil(ByVal oForm As Form, ByVal fCondition As Func(Of Boolean), Optional ByVal iTimeout As Integer = 30000)
        Dim dtEnd As Date = Now.AddMilliseconds(iTimeout)
        Do Until CBool(oForm.Invoke(fCondition))
            If Now > dtEnd Then Throw New TimeoutException("The condition did not hold in time")
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Logs in through the login dialog; returns the dialog when it stays open.</summary>
    Public Function LogIn(ByVal sUser As String, ByVal sPassword As String) As frmLogin
        Dim oLogin As frmLogin = WaitForm(Of frmLogin)()
        Dim iMessages As Integer = Messages.Count
        oLogin.BeginInvoke(Sub()
                               oLogin.txtUserName.Text = sUser
                               oLogin.txtPassword.Text = sPassword
                               oLogin.btnOK.PerformClick()
                           End Sub)
        Dim dtEnd As Date = Now.AddSeconds(30)
        Do While oLogin.Visible AndAlso Messages.Count = iMessages AndAlso Now < dtEnd
            Thread.Sleep(100)
        Loop
        Thread.Sleep(300)
        Return If(oLogin.Visible, oLogin, Nothing)
    End Function

    ''' <summary>Starts the program and logs in as the default administrator.</summary>
    Public Function StartAsAdmin() As frmMain
        LogIn("Admin", "Brimerel")
        Dim oMain As frmMain = WaitForm(Of frmMain)()
        WaitUntil(oMain, Function() oMain.lblUser.Text <> String.Empty)
        oStartedMain = oMain
        Return oMain
    End Function

    ''' <summary>
    ''' What frmMain_Load does after a passed hardware check, which fails here: the scanner list
    ''' (the virtual scanner, chosen), scanning enabled.
    ''' </summary>
    Public Shared Sub BeginBehindHardwareCheck(ByVal oMain As frmMain, ByVal sBedImage As String)
        Environment.SetEnvironmentVariable("VM_SCANNER_BED", sBedImage)
        oMain.Invoke(Sub()
                         modGlobal.oScanner.ScannerName = "Virtual Flatbed Scanner"
                         Invoke(oMain, "LoadDeviceNames")
                         SetField(oMain, "blNoScanner", False)
                         oMain.btnScan.Enabled = True
                         oMain.mnuSystemScan.Enabled = True
                     End Sub)
    End Sub

    Public Shared Function GetField(ByVal o As Object, ByVal sName As String) As Object
        Return o.GetType.GetField(sName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    Public Shared Sub SetField(ByVal o As Object, ByVal sName As String, ByVal oValue As Object)
        o.GetType.GetField(sName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(o, oValue)
    End Sub

    Public Shared Function Invoke(ByVal o As Object, ByVal sName As String, ParamArray aArgs() As Object) As Object
        Return o.GetType.GetMethod(sName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(o, aArgs)
    End Function

    ''' <summary>True when the program's thread has ended.</summary>
    Public Function Ended(Optional ByVal iTimeout As Integer = 15000) As Boolean
        Return oThread.Join(iTimeout)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If OpenForms().Except(aEarlierForms).OfType(Of frmLogin).Any(Function(f) f.Visible) Then StartAsAdmin()
            Dim oMain As frmMain = If(OpenForms().Except(aEarlierForms).OfType(Of frmMain).FirstOrDefault(), oStartedMain)
            If oMain IsNot Nothing Then oMain.Invoke(Sub() Application.Exit())
        Catch ex As Exception
        End Try
        ' A program thread left running (Mono now and then loses the quit message) would share Mono's
        ' window state with the next test's program thread and break it.
        If Not oThread.Join(10000) Then
            Console.WriteLine("The program did not end; its thread is aborted.")
            oThread.Abort()
            oThread.Join(5000)
        End If
        blStop = True
        oWatcher.Join(2000)
    End Sub

End Class
