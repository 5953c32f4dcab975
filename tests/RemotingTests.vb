''' <summary>
''' Drives the running program the way a remoting client would. With the ActiveX tab enabled, the
''' test gets a proxy to the program's TCP endpoint and sends text messages, waiting on the form's
''' thread for each one to show in the controls. It then has the program read a virtual bed image
''' and reads the decoded codes back through the proxy's data properties before shutting the program
''' down with a message. A separate window manager process runs throughout so that minimising and
''' restoring the window can be read back.
''' </summary>
Public Class RemotingTests

    <Fact>
    Public Sub ClientMessagesDriveTheProgramAndReadTheRack()
        ' The array is 6 columns by 4 rows, the shape of the rack chosen later by index 2; the
        ' other 22 cells stay Nothing, so only two codes are printed on the bed.
        Dim aCodes(5, 3) As String
        aCodes(1, 0) = "REMOTE-1"
        aCodes(0, 1) = "REMOTE-2"
        ' A window manager, so that the window's state can be read back.
        Dim oWindowManager As Diagnostics.Process = Diagnostics.Process.Start("openbox")
        ' Gives the window manager time to start before the program creates its main window.
        Threading.Thread.Sleep(2000)
        Try
            Using oHost As New ProgramHost
                Dim oMain As frmMain = oHost.StartAsAdmin()
                oMain.Invoke(Sub()
                                 ' Index 0 is the 96-position rack, so the expected count later
                                 ' resolves to 96.
                                 oMain.cboRackSize1.SelectedIndex = 0
                                 oMain.mnuEnableActiveX.Checked = True
                                 Assert.True(oMain.tabControl1.TabPages.Contains(oMain.tabActiveX))
                             End Sub)
                ' Activator.GetObject only builds a proxy; the program is first contacted by the
                ' property read on the next line.
                Dim oClient As IVMControl.IVMControl = CType(Activator.GetObject(GetType(IVMControl.IVMControl), "tcp://localhost:8000/VMHS"), IVMControl.IVMControl)
                Assert.True(oClient.pUILoaded OrElse Not oClient.pDisconnecting)
                oClient.SendMessage("NumberExpected48")
                ProgramHost.WaitUntil(oMain, Function() oMain.numExpected1.Value = 48)
                oClient.SendMessage("NumberExpected-1")
                ' With the 96 rack selected, an expected number of -1 turns into the full rack
                ' count of 96.
                ProgramHost.WaitUntil(oMain, Function() oMain.numExpected1.Value = 96)
                oClient.SendMessage("EnabledTrue")
                oClient.SendMessage("Hello")
                ' Each message adds one entry holding the text after its command word, and the
                ' plain "Hello" adds an empty entry, so four messages give 48, -1, True and an
                ' empty string.
                ProgramHost.WaitUntil(oMain, Function() oMain.lstActiveX.Items.Count = 4)
                Assert.Equal({"48", "-1", "True", ""}, CType(oMain.Invoke(Function() oMain.lstActiveX.Items.Cast(Of String).ToArray()), String()))
                oClient.SendMessage("VisibleFalse")
                ' "VisibleFalse" minimises the window rather than hiding it.
                ProgramHost.WaitUntil(oMain, Function() oMain.WindowState = FormWindowState.Minimized)
                oClient.SendMessage("VisibleTrue")
                ProgramHost.WaitUntil(oMain, Function() oMain.WindowState <> FormWindowState.Minimized)
                ' The two Visible messages add two more entries, for six in all.
                ProgramHost.WaitUntil(oMain, Function() oMain.lstActiveX.Items.Count = 6)
                ' The bed is written only now, so the read below decodes the two REMOTE codes.
                ProgramHost.BeginBehindHardwareCheck(oMain, MakeBed(aCodes, New RectangleF(0.87, 1.29, 2.84, 4.25)))
                oMain.Invoke(Sub() oMain.cboRackSize1.SelectedIndex = 2)
                oClient.SendMessage("Read")
                ' Row 0 of the results holds the count of codes read, which is 2 for this bed.
                ProgramHost.WaitUntil(oMain, Function() CStr(oMain.dgResults1.Rows(0).Cells("colData1").Value) = "2", 60000)
                Assert.Equal("REMOTE-1", oClient.p2DData(1, 3))
                Assert.Equal("REMOTE-1", oClient.p1DData(7))
                oMain.Invoke(Sub() oMain.mnuEnableActiveX.Checked = False)
                Assert.False(CBool(oMain.Invoke(Function() oMain.tabControl1.TabPages.Contains(oMain.tabActiveX))))
                oMain.Invoke(Sub() oMain.mnuEnableActiveX.Checked = True)
                oClient.SendMessage("ShutDown")
                ' "ShutDown" has to end the program thread on its own; Ended joins it for up to 30
                ' s.
                Assert.True(oHost.Ended(30000))
            End Using
        Finally
            ' Runs even when an assertion fails, so the window manager never outlives the test.
            oWindowManager.Kill()
        End Try
    End Sub

End Class
