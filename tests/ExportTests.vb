Imports System.Data.Odbc
Imports System.Diagnostics
Imports NPOI.HSSF.UserModel

Public Class ExportTests

    ''' <summary>
    ''' This rack area is passed to MakeBed with the scanned codes in the full export test.
    ''' </summary>
    Private Shared ReadOnly RackArea As New RectangleF(0.87, 1.29, 2.84, 4.25)

    ''' <summary>
    ''' Any folder left from an earlier run is deleted, so the file checks only see output from this
    ''' run.
    ''' </summary>
    Private Shared Function NewFolder(ByVal sName As String) As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), sName)
        If Directory.Exists(sFolder) Then Directory.Delete(sFolder, True)
        Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    ''' <summary>
    ''' Joins the text of every cell on every sheet with spaces, so a code can be found whichever
    ''' layout placed it.
    ''' </summary>
    Private Shared Function XlsText(ByVal sFile As String) As String
        Using fs As FileStream = File.OpenRead(sFile)
            Dim oBook As New HSSFWorkbook(fs)
            Return String.Join(" ", Enumerable.Range(0, oBook.NumberOfSheets).SelectMany(Function(s) oBook.GetSheetAt(s).Cast(Of NPOI.SS.UserModel.IRow)).SelectMany(Function(r) r.Cells).Select(Function(c) c.ToString()))
        End Using
    End Function

    <Fact>
    Public Sub EveryCheckedExportSendsTheScannedRack()
        Dim sFolder As String = NewFolder("vmexport")
        ' The Tubes table is emptied first, so the count at the end only sees rows written by this
        ' scan.
        Using oOdbc As New OdbcConnection("DSN=VisionMate;UID=vm;PWD=vm")
            oOdbc.Open()
            Call New OdbcCommand("DELETE FROM Tubes", oOdbc).ExecuteNonQuery()
        End Using
        ' The 6 x 4 rack's codes start with "E". The assertions below expect codes such as E00,
        ' E10 and E53 from it.
        Dim aCodes(,) As String = RackCodes(6, 4, "E")
        ' The serial port is one end of a socat pseudo terminal whose other end writes into a file
        ' (tests/run.sh runs Mono with stubs/ptyserial.c, which answers the modem-line requests).
        Dim sPort As String = Path.Combine(sFolder, "ttyVM")
        Dim sReceived As String = Path.Combine(sFolder, "serial.txt")
        ' socat -u copies one way, from a new raw pseudo terminal into the file. The link option
        ' makes sPort a path to that terminal.
        Dim oSocat As Process = Process.Start("socat", "-u pty,raw,echo=0,link=" & sPort & " CREATE:" & sReceived)
        ' The program must not open the port before socat has created the link.
        Do Until File.Exists(sPort)
            Threading.Thread.Sleep(100)
        Loop
        ' GemBox needs its license set before the Excel export runs.
        GemBox.Spreadsheet.SpreadsheetInfo.SetLicense("FREE-LIMITED-KEY")
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ProgramHost.BeginBehindHardwareCheck(oMain, MakeBed(aCodes, RackArea))
            oMain.Invoke(Sub()
                             oMain.cboRackSize1.SelectedIndex = 2
                             With oMain.pgCSV.SelectedObject
                                 .Directory = sFolder
                                 .FileNameMethod = "Use Fixed Filename"
                                 .Filename = "csvrack"
                             End With
                             With oMain.pgVMCSV.SelectedObject
                                 .Directory = sFolder.Replace("/", "\")
                                 .AddDateToFilename = False
                             End With
                             With oMain.pgXML.SelectedObject
                                 .Directory = sFolder
                                 .AddDateToFilename = False
                             End With
                             oMain.pgXL.SelectedObject.Directory = sFolder
                             With oMain.pgODBC.SelectedObject
                                 .ConnectionType = "DSN"
                                 .DSN = "VisionMate"
                                 .LoginName = "vm"
                                 .LoginPassword = "vm"
                                 .Table = "Tubes"
                             End With
                             oMain.pgCOM.SelectedObject.PortName = sPort
                             ' Checking all six export menu items makes one scan go through every
                             ' export.
                             For Each oItem As ToolStripMenuItem In {oMain.mnuExportCSV, oMain.mnuExportVMCSV, oMain.mnuExportXML, oMain.mnuExportXL, oMain.mnuExportCOM, oMain.mnuExportODBC}
                                 oItem.Checked = True
                             Next
                             oMain.txtRackIDFixed.Text = "EXP-1"
                             ' The fixed rack ID EXP-1 names most of the output files checked
                             ' below.
                             oMain.mnuRackIDFixed.PerformClick()
                             oMain.btnScan.PerformClick()
                         End Sub)
            ' Waits up to 60 seconds until the workbook exists and the Scan button is enabled
            ' again.
            ProgramHost.WaitUntil(oMain, Function() File.Exists(Path.Combine(sFolder, "EXP-1.xls")) AndAlso oMain.btnScan.Enabled, 60000)
            ' The extra second gives the remaining exports time to finish writing before the
            ' program is shut down.
            Threading.Thread.Sleep(1000)
            End Using
            ' socat is stopped before serial.txt is read.
            oSocat.Kill()
            ' The serial output is the rack ID, then one position and code per line, ending in CR
            ' LF. It runs along row A first: A01, then A02.
            Assert.StartsWith("EXP-1" & vbCrLf & "A01,E00" & vbCrLf & "A02,E10", File.ReadAllText(sReceived))
            Assert.Contains("E53", File.ReadAllText(Path.Combine(sFolder, "csvrack.csv")))
            Assert.Contains("E53", File.ReadAllText(Path.Combine(sFolder, "EXP-1.txt")))
            Dim sXml As String = File.ReadAllText(Path.Combine(sFolder, "EXP-1.xml"))
            Assert.Contains("ID=""EXP-1""", sXml)
            Assert.Contains("<Tube Location=""D06"">E53</Tube>", sXml)
            ' The CSV file instead runs down the columns, A01 then B01, and uses the platform's
            ' line ending.
            Assert.StartsWith("Rack: EXP-1" & Environment.NewLine & "A01,E00" & Environment.NewLine & "B01,E01", File.ReadAllText(Path.Combine(sFolder, "csvrack.csv")))
            Assert.Contains("E53", XlsText(Path.Combine(sFolder, "EXP-1.xls")))
            Using oOdbc As New OdbcConnection("DSN=VisionMate;UID=vm;PWD=vm")
            oOdbc.Open()
            ' A 6 x 4 rack should give 24 rows under rack ID EXP-1.
            Assert.Equal(24, Convert.ToInt32(New OdbcCommand("SELECT COUNT(*) FROM Tubes WHERE Rack_ID = 'EXP-1'", oOdbc).ExecuteScalar()))
            End Using
    End Sub

    ''' <summary>A 2 x 2 rack laid out as the exports read it: row A last.</summary>
    Private Shared ReadOnly Data2x2(,) As String = {{"B1", "A1"}, {"B2", "A2"}}

    <Fact>
    Public Sub UnknownNamingMethodWritesNoFileName()
        Dim sFolder As String = NewFolder("vmnaming")
        ' "Unknown" matches none of the naming methods the test suite sets elsewhere. The file
        ' name is then expected to be "No FileName".
        Dim oCsv As New cCSV With {.Directory = sFolder, .FileNameMethod = "Unknown"}
        oCsv.RackID = "R1"
        oCsv.RackData = Data2x2
        oCsv.SendRack()
        Assert.True(File.Exists(Path.Combine(sFolder, "No FileName.csv")))
    End Sub

    <Fact>
    Public Sub EveryExcelLayoutWritesTheCodesAndAnExistingWorkbookGetsANewSheet()
        GemBox.Spreadsheet.SpreadsheetInfo.SetLicense("FREE-LIMITED-KEY")
        Dim sFolder As String = NewFolder("vmxl")
        ' Each layout writes to its own workbook, because the rack ID, and so the file name, is
        ' the layout name.
        For Each sLayout As String In {"Rack Layout", "Column Layout", "Row Layout", "Formatted Rack Layout"}
            Dim oXL As New cXL With {.Directory = sFolder, .FileNameMethod = "Use Rack Name", .DataLayout = sLayout, .AddSheetIfExists = True}
            oXL.RackID = sLayout
            oXL.RackData = Data2x2
            oXL.SendRack()
            Dim sText As String = XlsText(Path.Combine(sFolder, sLayout & ".xls"))
            Assert.Contains("A1", sText)
            Assert.Contains("B2", sText)
        Next
        ' Same rack ID as the Row Layout workbook, with AddSheetIfExists on. The existing file
        ' should gain a second sheet rather than be replaced.
        Dim oAgain As New cXL With {.Directory = sFolder, .FileNameMethod = "Use Rack Name", .AddSheetIfExists = True}
        oAgain.RackID = "Row Layout"
        oAgain.RackData = Data2x2
        oAgain.SendRack()
        Using fs As FileStream = File.OpenRead(Path.Combine(sFolder, "Row Layout.xls"))
            Assert.Equal(2, New HSSFWorkbook(fs).NumberOfSheets)
        End Using
    End Sub

    <Fact>
    Public Sub ARackRecordWithoutARackIDFieldIsWrittenAndFailedFileExportsAreReported()
        Using oOdbc As New OdbcConnection("DSN=VisionMate;UID=vm;PWD=vm")
            oOdbc.Open()
            Call New OdbcCommand("DELETE FROM Racks", oOdbc).ExecuteNonQuery()
        End Using
        GemBox.Spreadsheet.SpreadsheetInfo.SetLicense("FREE-LIMITED-KEY")
        ' A folder that cannot be made, because its parent is a file.
        Dim sBad As String = Path.Combine(NewFolder("vmbad"), "file")
        File.WriteAllText(sBad, "")
        ' Creating "sub" under a file fails, so each file export below must fail.
        sBad = Path.Combine(sBad, "sub")
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ' The host collects every message shown, so the count is taken as a baseline after
            ' start-up.
            Dim iMessages As Integer = oHost.Messages.Count
            ' A rack record with an empty RackIDField is expected to be written without a message.
            Dim oRecord As New cODBCConnection With {.ConnectionType = "DSN", .DSN = "VisionMate", .LoginName = "vm", .LoginPassword = "vm", .Table = "Racks", .RecordType = "Rack", .RackIDField = ""}
            oRecord.RackID = "R8"
            oRecord.RackData = Data2x2
            oMain.Invoke(Sub() oRecord.SendRack())
            Assert.Equal(iMessages, oHost.Messages.Count)
            Dim oCsv As New cCSV With {.Directory = sBad}
            Dim oVmCsv As New cVMCSV With {.Directory = sBad}
            Dim oXL As New cXL With {.Directory = sBad}
            oCsv.RackID = "R8"
            oVmCsv.RackID = "R8"
            oXL.RackID = "R8"
            oCsv.RackData = Data2x2
            oVmCsv.RackData = Data2x2
            oXL.RackData = Data2x2
            oMain.Invoke(Sub() oCsv.SendRack())
            oMain.Invoke(Sub() oVmCsv.SendRack())
            oMain.Invoke(Sub() oXL.SendRack())
            ' Each of the three failed file exports should add exactly one message.
            Assert.Equal(iMessages + 3, oHost.Messages.Count)
        End Using
        Using oOdbc As New OdbcConnection("DSN=VisionMate;UID=vm;PWD=vm")
            oOdbc.Open()
            ' Data2x2 keeps row A last, so the record's A1 and B2 columns are expected to hold
            ' "A1" and "B2".
            Assert.Equal(1, Convert.ToInt32(New OdbcCommand("SELECT COUNT(*) FROM Racks WHERE A1 = 'A1' AND B2 = 'B2'", oOdbc).ExecuteScalar()))
        End Using
    End Sub

End Class
