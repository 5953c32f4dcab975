''' <summary>
''' Sets up an external scanner button program so that its ini files point at this application's
''' executable and at a shared buttons folder. SetupButtonManager writes a driver path and model
''' name into that program's registry key and then calls WriteIniFiles. WriteIniFiles stops a
''' running copy of the program, creates the ini folder tree, and writes four ini files from
''' embedded resources through CreateIniFile with two placeholders filled in. It then starts the
''' program again with a /gogoscan argument.
''' </summary>
Public Class cFBBM
    ''' <summary>
    ''' Per-machine folder under CommonApplicationData; CreateIniFile writes it with a trailing
    ''' backslash in place of [Target_Folder].
    ''' </summary>
    Private sButtonsFolder As String = _
        System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
        "\Brimerel\VisionMate SR\Buttons"

    Friend Function WriteIniFiles() As Boolean
        Dim blSuccess As Boolean = False
        Dim blREsult As Boolean
        Try
            Dim sAppPath As String = Nothing
#Region "Close Avision Button Manager"
            Dim sProgFilesx86 As String = _
                System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            ' Default location under Program Files, used only when no copy of the program is
            ' running.
            sAppPath = sProgFilesx86 & "\Avision\Button Manager\ButtonManager.exe"

            Dim allBBM() As Process = System.Diagnostics.Process.GetProcessesByName("ButtonManager")
            ' check if any Button Manager processes are active, if so
            ' then close them
            If allBBM.Length > 0 Then
                ' close the current app
                sAppPath = allBBM(0).MainModule.FileName
                allBBM(0).Kill()
                allBBM(0).Close()
            End If
            allBBM = Nothing
            ' A half-second wait gives the ended process time to release its files before they are
            ' rewritten.
            System.Threading.Thread.Sleep(500)

#End Region
#Region "write FBBM ini files"
            ' check the existence of the c:\Avision_FBBM folder
            Dim diAva6Plus As New System.IO.DirectoryInfo("C:\Avision_FBBM")
            If diAva6Plus.Exists = False Then
                diAva6Plus.Create()
            End If
            diAva6Plus = New System.IO.DirectoryInfo("C:\Avision_FBBM\DATA")
            If diAva6Plus.Exists = False Then
                diAva6Plus.Create()
            End If
            diAva6Plus = New System.IO.DirectoryInfo("C:\Avision_FBBM\DATA\AVA6 Plus")
            If diAva6Plus.Exists = False Then
                diAva6Plus.Create()
            End If
            diAva6Plus = Nothing


            ' Each result overwrites the previous one and none is checked, so this method still
            ' returns True when an ini write fails inside CreateIniFile.
            blREsult = CreateIniFile(My.Resources.data, "data.ini")
            blREsult = CreateIniFile(My.Resources.data1, "data1.ini")
            blREsult = CreateIniFile(My.Resources.data2, "data2.ini")
            blREsult = CreateIniFile(My.Resources.scanData, "scanData.ini")

#End Region
            ' Start throws if no program exists at sAppPath, which makes the method return False
            ' after the ini files have already been written.
            System.Diagnostics.Process.Start(sAppPath, "/gogoscan")
            GC.Collect()
            blSuccess = True
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                               " Error is: " & ex.Message)
        End Try
        Return blSuccess
    End Function

    ''' <summary>
    ''' ByRef leaves the caller's string unchanged because Replace works on the local copy sINI2.
    ''' </summary>
    Friend Function CreateIniFile(ByRef sINI As String, ByVal sFileName As String) As Boolean
        Dim blSuccess As Boolean = False
        Try
            Dim sINI2 As String = sINI
            sINI2 = sINI2.Replace("[Target_Folder]", Me.sButtonsFolder & "\")
            sINI2 = sINI2.Replace("[Target_App]", Application.ExecutablePath)
            ' The StreamWriter replaces any existing file of that name.
            Dim swIni As New System.IO.StreamWriter("C:\Avision_FBBM\Data\AVA6 Plus\" & sFileName)
            swIni.Write(sINI2)
            swIni.Close()
            swIni.Dispose()
            blSuccess = True
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                               " Error is: " & ex.Message)
        End Try
        Return blSuccess
    End Function

    Friend Function SetupButtonManager() As Boolean
        Dim blSuccess As Boolean = False
        Try
            ' Opening the key writable under HKEY_LOCAL_MACHINE needs administrative rights; if
            ' the key is missing, OpenSubKey returns Nothing and SetValue throws, so the method
            ' returns False without writing the ini files.
            Dim regk_buttons As Microsoft.Win32.RegistryKey = _
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Avision\Button Manager", True)
            ' get the current path to the windows directory
            Dim sWindows As String = System.Environment.GetEnvironmentVariable("windir")
            ' build the path to the avision A6 Plus twain source
            Dim sDriverPath As String = sWindows & "\Twain_32\Scanner\AVA6PlusG\A6Plus.dll"
            ' write the path and scanner model to the registry
            regk_buttons.SetValue("DriverPath", sDriverPath)
            regk_buttons.SetValue("ModelName", "AVA6 Plus")
            regk_buttons.Close()
            regk_buttons = Nothing
            ' write the ini files; True only when they were written too
            blSuccess = WriteIniFiles()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                               " Error is: " & ex.Message)
        End Try
        Return blSuccess
    End Function
End Class
