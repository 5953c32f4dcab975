' Shows a splash or About form that fades in and out on a timer. During start-up it also prepares
' the working folders, optional tracing and per-user registry values before handing over to the
' main form. Load creates the folders first, then enables tracing, then starts timFade and, in
' splash mode, checks the registry. Each timFade tick moves Opacity by 0.01, and blRising and
' blAbout decide whether the form holds, fades, shows the main form or closes. Load reads blAbout,
' so it must be set before the form loads.
Option Strict On
Option Explicit On 

Imports GemBox.Spreadsheet
Imports System.IO
Imports Microsoft.Win32
Public Class frmSplash

    ''' <summary>
    ''' True while the fade-in phase runs. Load sets it and the tick handler clears it at full
    ''' opacity, after which every tick fades the form out.
    ''' </summary>
    Private blRising As Boolean = False
    ''' <summary>
    ''' Set by the caller before showing the form to use it as an About box. In that mode there is
    ''' no registry check, the fade stops at full opacity until the picture is clicked, and the form
    ''' closes instead of showing the main form.
    ''' </summary>
    Public blAbout As Boolean = False

    Public Event Finished()


    ''' <summary>
    ''' Tracing is opt-in: only when a Trace.Config file exists in the trace folder is a switch set
    ''' to Info and a listener added. The listener writes to a new text file named from the current
    ''' time, and AutoFlush sends each entry to disk at once.
    ''' </summary>
    Private Sub EnableTrace()
        Try
            Dim fiFileInfo As New FileInfo(sTraceFolder & "\Trace.Config")
            If fiFileInfo.Exists = True Then
                tSwitch = New TraceSwitch("VMTrace", "VisionMate Flatbed Debugging Trace")
                tSwitch.Level = TraceLevel.Info
                Trace.AutoFlush = True
                Trace.Listeners.Add(New TextWriterTraceListener(sTraceFolder & "\" & Now.ToString("yyyyMMddhhmmss") & ".txt"))
                Trace.TraceInformation("Tracing started " & Now.ToString)
            End If
            fiFileInfo = Nothing
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each of the three steps has its own Try, so a failure in one still lets the later ones run.
    ''' The folders are created before EnableTrace because its listener writes into the trace
    ''' folder.
    ''' </summary>
    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            With New System.IO.DirectoryInfo(sConfigFolder)
                If .Exists = False Then
                    .Create()
                End If
            End With

            With New System.IO.DirectoryInfo(sTraceFolder)
                If .Exists = False Then
                    .Create()
                End If
            End With

            With New System.IO.DirectoryInfo(sImagesFolder)
                If .Exists = False Then
                    .Create()
                End If
            End With

            With New System.IO.DirectoryInfo(sButtonsFolder)
                If .Exists = False Then
                    .Create()
                End If
            End With
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.ToString)
        End Try

        Try
            EnableTrace()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try

        Try
            ' Pixels drawn in the form's back colour become transparent, so only the picture
            ' shows.
            TransparencyKey = BackColor

            blRising = True
            Opacity = 0

            ' At 10 ms per tick and 0.01 per step, fading in from 0 to 1 takes about 100 ticks,
            ' roughly one second.
            timFade.Interval = 10

            timFade.Enabled = True

            If blAbout = False Then
                ' Only the call's side effect of writing registry values matters here; the result
                ' is not read.
                Dim blValidUser As Boolean = CheckWindowsUser()

                fMain = New frmMain
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub timFade_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timFade.Tick
        Try
            'if we're rising the opacity gets a bit higher each tick
            'when we reach the required level we start fading
            If blRising Then
                If Opacity < 1 Then
                    Opacity += 0.01
                Else
                    blRising = False
                    If blAbout = False Then
                        ' In splash mode the next tick comes 2000 ms later, holding the form at
                        ' full opacity for two seconds before the else branch starts the fade-out.
                        timFade.Interval = 2000
                    Else
                        ' In About mode the form stays fully visible until a click on the picture
                        ' restarts the timer. Because blRising is now False, that restart fades
                        ' the form out.
                        timFade.Enabled = False
                    End If

                End If
            Else
                'while fading just keep decreasing the opacity
                'once we reach zero we can hide the form
                timFade.Interval = 10
                ' The interval is reset to 10 ms, so the fade-out also takes about 100 ticks.
                If Opacity > 0 Then
                    Opacity -= 0.01
                Else
                    If blAbout = False Then
                        ' Stopping the timer first means the main form is created and shown only
                        ' once.
                        timFade.Enabled = False
                        fMain = New frmMain
                        fMain.Show()
                        GC.Collect()
                    Else
                        Close()
                        MyBase.Dispose()
                        GC.Collect()
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Single and double clicks both restart the fade in About mode; in splash mode clicks are
    ''' ignored.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        If blAbout Then
            timFade.Enabled = True
        End If
    End Sub

    Private Sub PictureBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.DoubleClick
        If blAbout Then
            timFade.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Registry values are written only when the subkey exists with at least one value but its Key
    ''' value is empty, or when reading throws. A missing subkey leaves the registry untouched. No
    ''' value is assigned to the function result, so it returns False.
    ''' </summary>
    Private Function CheckWindowsUser() As Boolean
        Try
            'open the registry key to our module path
            Dim rkKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\MontiVision\SmartControl")
            'check to see if there are any values at the key
            If rkKey IsNot Nothing AndAlso rkKey.ValueCount > 0 Then
                Dim User As String = CStr(rkKey.GetValue("Key"))
                rkKey.Close()

                If User = vbNullString Then
                    CreateNewUser()
                End If
            End If

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & " Error is: " & ex.ToString)
            CreateNewUser()
        End Try
    End Function

    ''' <summary>
    ''' Writes a Key value under each component subkey of the current user's hive, one
    ''' WriteToRegistry call per component.
    ''' </summary>
    Private Sub CreateNewUser()
        Try
            WriteToRegistry("SOFTWARE\Montivision\SmartControl", "Key", "YOUR_SMARTCONTROL_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\ImageRenderer ", "Key", "YOUR_IMAGERENDERER_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\LinFilter ", "Key", "YOUR_LINFILTER_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\LookUpTable ", "Key", "YOUR_LOOKUPTABLE_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\FilterSDK ", "Key", "YOUR_FILTERSDK_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\BarcodeDecoderEx ", "Key", "YOUR_BARCODEDECODEREX_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\ImageFileSource ", "Key", "YOUR_IMAGEFILESOURCE_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\Crop ", "Key", "YOUR_CROP_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\Grabber ", "Key", "YOUR_GRABBER_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\Gray ", "Key", "YOUR_GRAY_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\Resize ", "Key", "YOUR_RESIZE_LICENSE_KEY")
            WriteToRegistry("SOFTWARE\Montivision\Mirror ", "Key", "YOUR_MIRROR_LICENSE_KEY")
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & " Error is: " & ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' CreateSubKey opens the subkey or creates it if absent, so this works whether or not the path
    ''' exists. A failure is shown to the user and traced but not rethrown, so the remaining writes
    ''' still run.
    ''' </summary>
    Private Sub WriteToRegistry(ByVal Location As String, ByVal Name As String, ByVal Data As String)
        Try
            With Registry.CurrentUser.CreateSubKey(Location)
                .SetValue(Name, Data)
                .Close()
            End With
        Catch ex As Exception
            MessageBox.Show("There was an error whilst creating registry entries for the new user: " & ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & " Error is: " & ex.ToString)
        End Try
    End Sub
End Class
