''' <summary>
''' Tests the scan path with a virtual scanner reading a generated bed image. One test decodes a 96
''' rack with empty and damaged positions into the rack grid, the counts and the text results. One
''' checks that a 24 rack is named by the rack ID typed before the scan, or by a fixed ID. One
''' checks that scanning stays available after scans that fail to start. Each test starts and logs
''' in through ProgramHost and enables scanning as the hardware check would. Decoding finishes off
''' the UI thread, so results are polled on the form's thread.
''' </summary>
Public Class ScanTests

    ''' <summary>
    ''' The rack area in inches on the 4.5 x 6.5 in bed, which is also the default scan area the
    ''' area tests start from.
    ''' </summary>
    Private Shared ReadOnly Rack96Area As New RectangleF(0.87, 1.29, 2.84, 4.25)

    ''' <summary>A 12 x 8 rack with codes, three empty positions and one damaged code.</summary>
    Private Shared Function Rack96() As String(,)
        Dim aCodes(11, 7) As String
        For c As Integer = 0 To 11
            For r As Integer = 0 To 7
                ' The code number is column * 8 + row: column 0 row 1 gives TB0001, and column 11
                ' row 6 gives TB0094.
                aCodes(c, r) = "TB" & (c * 8 + r).ToString("0000")
            Next
        Next
        aCodes(0, 0) = Nothing
        aCodes(5, 3) = Nothing
        aCodes(11, 7) = Nothing
        ' The "!" prefix makes MakeBed blank a band across the code at column 7, row 2. With the
        ' three empty positions, 96 - 3 - 1 leaves 92 readable codes.
        aCodes(7, 2) = "!TB0058"
        Return aCodes
    End Function

    <Fact>
    Public Sub ScanButtonDecodesTheRackIntoGridTableAndCounts()
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ProgramHost.BeginBehindHardwareCheck(oMain, MakeBed(Rack96(), Rack96Area))
            ' The close window is a private field, read by reflection so that its visibility
            ' during the scan can be checked.
            Dim oClose As frmClose = CType(ProgramHost.GetField(oMain, "_fClose"), frmClose)
            oMain.Invoke(Sub()
                             oMain.cboRackSize1.SelectedIndex = 0
                             oMain.btnFullScreenDecoding.PerformClick()
                             oMain.btnScan.PerformClick()
                         End Sub)
            ' During full-screen decoding, the close window is shown and the viewer control is
            ' moved onto the main form; the assertions below check both are undone afterwards.
            ProgramHost.WaitUntil(oMain, Function() oClose.Visible AndAlso oMain.mvSmart1.Parent Is oMain)
            ProgramHost.WaitUntil(oMain, Function() oMain.dgResults1.Rows(0).Cells("colData1").Value IsNot Nothing AndAlso oMain.dgResults1.Rows(0).Cells("colData1").Value.ToString <> "", 60000)
            oMain.Invoke(Sub()
                             Dim dg As DataGridView = oMain.dgRack1
                             Assert.Equal(12, dg.ColumnCount)
                             Assert.Equal(8, dg.RowCount)
                             ' Grid rows are rack rows and grid columns are rack columns, so row
                             ' 1, column 0 holds TB0001.
                             Assert.Equal("TB0001", dg.Rows(1).Cells(0).Value)
                             Assert.Equal("TB0094", dg.Rows(6).Cells(11).Value)
                             ' An empty position shows "No Tube" in red, and the damaged code
                             ' shows "No Read" in orange.
                             Assert.Equal("No Tube", dg.Rows(0).Cells(0).Value)
                             Assert.Equal(Color.Red, dg.Rows(0).Cells(0).Style.BackColor)
                             Assert.Equal("No Read", dg.Rows(2).Cells(7).Value)
                             Assert.Equal(Color.Orange, dg.Rows(2).Cells(7).Style.BackColor)
                             Assert.Equal("No Tube", dg.Rows(3).Cells(5).Value)
                             ' The counts rows are read, no read and no tube: 92, 1 and 3.
                             Assert.Equal("92", oMain.dgResults1.Rows(0).Cells("colData1").Value.ToString)
                             Assert.Equal("1", oMain.dgResults1.Rows(1).Cells("colData1").Value.ToString)
                             Assert.Equal("3", oMain.dgResults1.Rows(2).Cells("colData1").Value.ToString)
                             ' Each text line is a row letter, a two-digit column number and the
                             ' code, tab-separated; TB0008 at column 1, row 0 becomes A, 02.
                             Assert.Contains("A" & vbTab & "02" & vbTab & "TB0008", oMain.txtResults1.Text)
                             Assert.StartsWith("Scan:", oMain.lblDecodeTime.Text)
                             Assert.Equal(oMain.lblRackID1.Text, oMain.TabRack1.Text)
                             Assert.False(oClose.Visible)
                             Assert.IsNotType(Of frmMain)(oMain.mvSmart1.Parent)
                         End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub RackIDAskedBeforeOrFixedNamesTheScanOfA24Rack()
        ' RackCodes joins the prefix, column and row, so column 5, row 3 is S24-53, as asserted
        ' below.
        Dim aCodes(,) As String = RackCodes(6, 4, "S24-")
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ProgramHost.BeginBehindHardwareCheck(oMain, MakeBed(aCodes, Rack96Area))
            oMain.Invoke(Sub()
                             oMain.cboRackSize1.SelectedIndex = 2
                             oMain.mnuRackIDBefore.PerformClick()
                         End Sub)
            ' The click opens the modal rack ID dialog, which would block an Invoke, so the click
            ' is posted with BeginInvoke.
            oMain.BeginInvoke(Sub() oMain.btnScan.PerformClick())
            Dim oAsk As frmRackID = oHost.WaitForm(Of frmRackID)()
            oAsk.Invoke(Sub()
                            ' The dialog offers a default rack name before the test replaces it.
                            Assert.Equal("Brimerel Rack", oAsk.txtRack1.Text)
                            oAsk.txtRack1.Text = "PLATE-7"
                            oAsk.btnOK.PerformClick()
                        End Sub)
            ProgramHost.WaitUntil(oMain, Function() CStr(oMain.dgResults1.Rows(0).Cells("colData1").Value) = "24", 60000)
            oMain.Invoke(Sub()
                             Assert.Equal("PLATE-7", oMain.TabRack1.Text)
                             Assert.Equal(6, oMain.dgRack1.ColumnCount)
                             Assert.Equal(4, oMain.dgRack1.RowCount)
                             Assert.Equal("S24-53", oMain.dgRack1.Rows(3).Cells(5).Value)
                             oMain.txtRackIDFixed.Text = "FIXED-1"
                             oMain.mnuRackIDFixed.PerformClick()
                             ' With a fixed ID, no dialog opens, so this click can run inside
                             ' Invoke.
                             oMain.btnScan.PerformClick()
                         End Sub)
            ProgramHost.WaitUntil(oMain, Function() CStr(oMain.dgResults1.Rows(0).Cells("colData1").Value) = "24", 60000)
            Assert.Equal("FIXED-1", CStr(oMain.Invoke(Function() oMain.TabRack1.Text)))
            ' Gives the second scan time to finish before the next one starts.
            Threading.Thread.Sleep(1500)
            oMain.Invoke(Sub()
                             oMain.ToolStripMenuItem3.PerformClick()
                             ' The menu item clears the count at once, and the wait below sees it
                             ' return to 24, so it also starts a new scan.
                             Assert.Equal("", CStr(oMain.dgResults1.Rows(0).Cells("colData1").Value))
                         End Sub)
            ProgramHost.WaitUntil(oMain, Function() CStr(oMain.dgResults1.Rows(0).Cells("colData1").Value) = "24", 60000)
        End Using
    End Sub

    <Fact>
    Public Sub AScanThatDoesNotStartOffersScanningAgain()
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ' Messages answered so far; the next steps should add none.
            Dim iMessages As Integer = oHost.Messages.Count
            Environment.SetEnvironmentVariable("VM_SCANNER_BED", MakeBed(RackCodes(6, 4, "N"), Rack96Area))
            oMain.Invoke(Sub()
                             ' A scanner name stored earlier that no attached scanner has.
                             modGlobal.oScanner.ScannerName = "Old Scanner"
                             ProgramHost.Invoke(oMain, "LoadDeviceNames")
                             ProgramHost.SetField(oMain, "blNoScanner", False)
                             oMain.btnScan.Enabled = True
                             oMain.mnuSystemScan.Enabled = True
                         End Sub)
            ' A stored scanner name that matches no device raised no message box.
            Assert.Equal(iMessages, oHost.Messages.Count)
            ' The bed path names no file, so the scan fails with one answered message.
            Environment.SetEnvironmentVariable("VM_SCANNER_BED", "none.png")
            oMain.Invoke(Sub() oMain.btnScan.PerformClick())
            Assert.Equal(iMessages + 1, oHost.Messages.Count)
            ' A directory with the previous image's name cannot be removed as a file, which
            ' produces the message checked below.
            Directory.CreateDirectory(modGlobal.sImagesFolder.Replace("\", "/") & "/busy")
            ProgramHost.SetField(oMain, "sImageName", "busy")
            oMain.Invoke(Sub()
                             Assert.True(oMain.btnScan.Enabled AndAlso oMain.mnuSystemScan.Enabled)
                             oMain.btnScan.PerformClick()
                             ' After each failed start, the Scan button and menu stay enabled.
                             Assert.True(oMain.btnScan.Enabled AndAlso oMain.mnuSystemScan.Enabled)
                             oMain.mnuRackIDBefore.PerformClick()
                         End Sub)
            Assert.Contains(oHost.Messages, Function(m) m.StartsWith("The previous scan image could not be removed"))
            ' This click opens the modal rack ID dialog, so it is posted rather than invoked.
            oMain.BeginInvoke(Sub() oMain.mnuSystemScan.PerformClick())
            Dim oAsk As frmRackID = oHost.WaitForm(Of frmRackID)()
            oAsk.Invoke(Sub() oAsk.btnCancel.PerformClick())
            ProgramHost.WaitUntil(oMain, Function() Not oAsk.Visible)
            ' Cancelling the rack ID dialog leaves scanning enabled.
            Assert.True(CBool(oMain.Invoke(Function() oMain.btnScan.Enabled)))
        End Using
    End Sub

End Class
