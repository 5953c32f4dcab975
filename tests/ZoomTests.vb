''' <summary>
''' Scans a rack in which the rack pass misses the tube at B03, then checks the zoom pass that
''' follows. ScanWithZoom builds the bed, points CSV export at a fixed file in a temporary folder,
''' starts the scan and runs the caller's action while the pass is under way. It then returns what
''' B03 shows. One test lets the pass read the tube and export; the other discards the pass and
''' expects no CSV file.
''' </summary>
Public Class ZoomTests

    Private Shared ReadOnly RackArea As New RectangleF(0.87, 1.29, 2.84, 4.25)
    Private Shared ReadOnly CsvFolder As String = Path.Combine(Path.GetTempPath(), "zoomcsv")

    ''' <summary>
    ''' Scans a 6 x 4 rack with the given code at B03 and CSV export on, does oDuringZoom while the
    ''' zoom pass runs, checks that the status shows Data Ready again, and returns B03 after it.
    ''' </summary>
    Private Shared Function ScanWithZoom(ByVal oMain As frmMain, ByVal sB03 As String, ByVal oDuringZoom As Action) As String
        Dim aCodes(,) As String = RackCodes(6, 4, "Z")
        ' aCodes(2, 1) is column 3, row B.
        aCodes(2, 1) = sB03
        Directory.CreateDirectory(CsvFolder)
        ' The folder is emptied so that the file counts below see only this scan's export.
        Array.ForEach(Directory.GetFiles(CsvFolder), AddressOf File.Delete)
        ProgramHost.BeginBehindHardwareCheck(oMain, MakeBed(aCodes, RackArea))
        oMain.Invoke(Sub()
                         oMain.cboRackSize1.SelectedIndex = 2
                         oMain.pgCSV.SelectedObject.Directory = CsvFolder
                         oMain.pgCSV.SelectedObject.FileNameMethod = "Use Fixed Filename"
                         oMain.mnuExportCSV.Checked = True
                         oMain.btnScan.PerformClick()
                     End Sub)
        ' The skip button showing marks the zoom pass as started, with B03 still No Read from the
        ' rack pass.
        ProgramHost.WaitUntil(oMain, Function() oMain.btnZoomSkip.Visible, 60000)
        Assert.Equal("No Read", CStr(oMain.Invoke(Function() oMain.dgRack1.Rows(1).Cells(2).Value)))
        oDuringZoom()
        ProgramHost.WaitUntil(oMain, Function() Not oMain.btnZoomSkip.Visible, 60000)
        ' The pass ends with the results shown again, then the exports.
        Threading.Thread.Sleep(2000)
        Assert.True(modGlobal.oStatus.DataReady)
        Return CStr(oMain.Invoke(Function() oMain.dgRack1.Rows(1).Cells(2).Value))
    End Function

    <Fact>
    Public Sub ZoomPassReadsTheTubeTheRackPassMissedAndExports()
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ' The empty action lets the pass run, and the tube drawn from ~SMALL21 is expected to
            ' read as SMALL21.
            Assert.Equal("SMALL21", ScanWithZoom(oMain, "~SMALL21", Sub()
                                                                    End Sub))
            Assert.Equal("24", CStr(oMain.Invoke(Function() oMain.dgResults1.Rows(0).Cells("colData1").Value)))
            Assert.Single(Directory.GetFiles(CsvFolder))
        End Using
    End Sub

    <Fact>
    Public Sub DiscardEndsThePassWithoutExport()
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            Assert.Equal("No Read", ScanWithZoom(oMain, "!DAMAGED", Sub() oMain.Invoke(Sub() oMain.btnZoomDiscard.PerformClick())))
            Assert.Empty(Directory.GetFiles(CsvFolder))
        End Using
    End Sub

End Class
