Imports System.Drawing.Imaging
Imports System.Reflection

Public Class ButtonTests

    ''' <summary>
    ''' The bitmap is written in full under the temp folder and only then moved into the Buttons
    ''' folder, so the program never finds a half-written file there.
    ''' </summary>
    Private Shared Sub DropImage(ByVal oImage As Bitmap, ByVal sName As String)
        Dim sTemp As String = Path.Combine(Path.GetTempPath(), sName)
        oImage.Save(sTemp, ImageFormat.Bmp)
        File.Move(sTemp, Path.Combine(ProgramHost.AppFolder, "Buttons", sName))
    End Sub

    <Fact>
    Public Sub TubeButtonShowsTheTubeCodeAndRackButtonScans()
        ' This is a 6 x 4 grid of codes with only the first cell filled. It later builds the rack
        ' bed the rack scan reads.
        Dim aCodes(5, 3) As String
        aCodes(0, 0) = "BTN-RACK"
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ' The tube image is a white 200-pixel square with the code image for TUBE-42 drawn at
            ' (60, 60).
            Using oTube As New Bitmap(200, 200), g As Graphics = Graphics.FromImage(oTube), oCode As Bitmap = CodeImage("TUBE-42")
                g.Clear(Color.White)
                g.DrawImageUnscaled(oCode, 60, 60)
                DropImage(oTube, "Tube1.bmp")
            End Using
            ' Reading the tube image should open the single-tube window. Its controls are then
            ' used on their own UI thread through Invoke.
            Dim oSingle As frmSingleTube = oHost.WaitForm(Of frmSingleTube)()
            oSingle.Invoke(Sub()
                               Assert.Equal("TUBE-42", oSingle.lblCode.Text)
                               oSingle.btnCopy.PerformClick()
                               Assert.Equal("TUBE-42", Clipboard.GetText())
                               oSingle.btnClose.PerformClick()
                           End Sub)
            ' This waits until the program has taken the image out of the Buttons folder before
            ' the next one is dropped.
            ProgramHost.WaitUntil(oMain, Function() Directory.GetFiles(Path.Combine(ProgramHost.AppFolder, "Buttons")).Length = 0)
            Using oBlank As New Bitmap(200, 200), g As Graphics = Graphics.FromImage(oBlank)
                g.Clear(Color.White)
                ' The second image is plain white, with no code to read.
                DropImage(oBlank, "Tube2.bmp")
            End Using
            ProgramHost.WaitUntil(oMain, Function() Directory.GetFiles(Path.Combine(ProgramHost.AppFolder, "Buttons")).Length = 0)
            ' The pause gives the program time to react to the blank image. The check that follows
            ' expects no visible single-tube window for it.
            Threading.Thread.Sleep(1500)
            Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is frmSingleTube AndAlso f.Visible)
            ProgramHost.BeginBehindHardwareCheck(oMain, MakeBed(aCodes, New RectangleF(0.87, 1.29, 2.84, 4.25)))
            oMain.Invoke(Sub() oMain.cboRackSize1.SelectedIndex = 2)
            Using oPress As New Bitmap(10, 10)
                ' Dropping a file named Rack1.bmp is what should start the rack scan that the wait
                ' below observes.
                DropImage(oPress, "Rack1.bmp")
            End Using
            ' Waits up to 60 seconds for the results grid to show one read.
            ProgramHost.WaitUntil(oMain, Function() CStr(oMain.dgResults1.Rows(0).Cells("colData1").Value) = "1", 60000)
            Assert.Equal("BTN-RACK", CStr(oMain.Invoke(Function() oMain.dgRack1.Rows(0).Cells(0).Value)))
        End Using
    End Sub

    <Fact>
    Public Sub WmUserMessagesBuildAStringThatIsShown()
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ' WndProc is not public, so it is reached by reflection and called directly with built
            ' messages.
            Dim oWndProc As MethodInfo = GetType(frmMain).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)
            oMain.BeginInvoke(Sub()
                                  ' Each character of "Scan OK" goes as its own &H400 message with
                                  ' the character code in LParam. A final 0 is expected to end the
                                  ' string and have it shown.
                                  For Each iChar As Integer In "Scan OK".Select(Function(ch) AscW(ch)).Concat({0})
                                      Dim oMessage As Message = Message.Create(oMain.Handle, &H400, IntPtr.Zero, New IntPtr(iChar))
                                      oWndProc.Invoke(oMain, New Object() {oMessage})
                                  Next
                              End Sub)
            Dim dtEnd As Date = Now.AddSeconds(10)
            ' Polls for up to 10 seconds, because the messages run later on the UI thread after
            ' BeginInvoke returns.
            Do Until oHost.Messages.Contains("Scan OK") OrElse Now > dtEnd
                Threading.Thread.Sleep(100)
            Loop
            Assert.Contains("Scan OK", oHost.Messages)
        End Using
    End Sub

End Class
