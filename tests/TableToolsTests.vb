Imports System.Diagnostics

Public Class TableToolsTests

    ''' <summary>Starts the program behind the hardware check and scans a 6 x 4 rack of codes.</summary>
    Private Shared Function ScanRack(ByVal oHost As ProgramHost) As frmMain
        ' RackCodes takes columns then rows, and aCodes(c, r) is column c + 1 and row letter r,
        ' coded Q, c, r; Q21 therefore sits at B:3 and Q53 is the last tube.
        Dim aCodes(,) As String = RackCodes(6, 4, "Q")
        ' Column 4, row C gets a code with leading zeros, which the tube search finds only when
        ' those zeros are ignored.
        aCodes(3, 2) = "00742"
        Dim oMain As frmMain = oHost.StartAsAdmin()
        ProgramHost.BeginBehindHardwareCheck(oMain, MakeBed(aCodes, New RectangleF(0.87, 1.29, 2.84, 4.25)))
        oMain.Invoke(Sub()
                         oMain.cboRackSize1.SelectedIndex = 2
                         oMain.txtRackIDFixed.Text = "PRINT-ME"
                         ' The fixed rack ID set here is what the printed grid later shows as Rack
                         ' ID PRINT-ME.
                         oMain.mnuRackIDFixed.PerformClick()
                         oMain.btnScan.PerformClick()
                     End Sub)
        ' The results grid showing 24, all 6 x 4 tubes, marks the scan as done; this wait is given
        ' a limit of 60000.
        ProgramHost.WaitUntil(oMain, Function() CStr(oMain.dgResults1.Rows(0).Cells("colData1").Value) = "24", 60000)
        Return oMain
    End Function

    Private Shared Function PdfText(ByVal sPdf As String) As String
        ' Given - as the output name, pdftotext writes the text to standard output, and the path
        ' is quoted so that spaces in it survive.
        Dim oInfo As New ProcessStartInfo("pdftotext", """" & sPdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using oProcess As Process = Process.Start(oInfo)
            ' The output is read to the end before WaitForExit, so a full pipe cannot stall the
            ' child while the test waits on it.
            Dim sText As String = oProcess.StandardOutput.ReadToEnd()
            oProcess.WaitForExit()
            Return sText
        End Using
    End Function

    Private Shared Function NewPdf(ByVal aBefore() As String) As String
        ' New PDFs are looked for in the PDF folder under the user profile.
        Dim sFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim dtEnd As Date = Now.AddSeconds(30)
        Do While Now < dtEnd
            ' A missing folder counts as no new file, and any name absent from the snapshot taken
            ' before printing counts as new.
            Dim aNew() As String = If(Directory.Exists(sFolder), Directory.GetFiles(sFolder, "*.pdf").Except(aBefore).ToArray(), New String() {})
            If aNew.Length > 0 Then
                ' A found file gets one more second, so the writer can finish before pdftotext
                ' reads it.
                Threading.Thread.Sleep(1000)
                Return aNew(0)
            End If
            Threading.Thread.Sleep(200)
        Loop
        ' After 30 seconds with no new file, the test fails with a timeout.
        Throw New TimeoutException("No PDF was printed")
    End Function

    ''' <summary>
    ''' Takes the snapshot before each print, so that NewPdf can tell the printed file from older
    ''' ones.
    ''' </summary>
    Private Shared Function PdfFiles() As String()
        Dim sFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Return If(Directory.Exists(sFolder), Directory.GetFiles(sFolder, "*.pdf"), New String() {})
    End Function

    <Fact>
    Public Sub TableOrdersCopySearchAndPrintsOfTableAndGrid()
        Using oHost As New ProgramHost
            Dim oMain As frmMain = ScanRack(oHost)
            oMain.Invoke(Sub()
                             oMain.btnTableCols.PerformClick()
                             ' In column order the text starts with a blank line and a
                             ' tab-separated header, then runs down column 01 from row A.
                             Assert.StartsWith(vbNewLine & "Column" & vbTab & "Row" & vbTab & "Code" & vbNewLine & "01" & vbTab & "A" & vbTab & "Q00" & vbNewLine & "01" & vbTab & "B" & vbTab & "Q01", oMain.txtResults1.Text)
                             Assert.False(oMain.btnTableRows.Checked)
                             oMain.btnTableRows.PerformClick()
                             ' Row order walks across row A first, so Q10 (column 02) follows Q00.
                             Assert.StartsWith(vbNewLine & "Row" & vbTab & "Column" & vbTab & "Code" & vbNewLine & "A" & vbTab & "01" & vbTab & "Q00" & vbNewLine & "A" & vbTab & "02" & vbTab & "Q10", oMain.txtResults1.Text)
                             oMain.btnTableCopy.PerformClick()
                             ' Copy takes the whole table text, header included.
                             Assert.Equal(oMain.txtResults1.Text, Clipboard.GetText())
                             oMain.btnTableCodesCopy.PerformClick()
                             ' Codes copy puts only the codes on the clipboard, one per CRLF line,
                             ' in the row order just chosen.
                             Assert.StartsWith("Q00" & vbCr & vbLf & "Q10" & vbCr & vbLf, Clipboard.GetText())
                             oMain.txtTableSearch.Text = "q21"
                             oMain.btnTableSearch.PerformClick()
                             ' Search ignores case, so q21 selects Q21 in the text.
                             Assert.Equal("Q21", oMain.txtResults1.SelectedText)
                             oMain.btnTableCut.PerformClick()
                             Assert.Equal("Q21", Clipboard.GetText())
                             ' Cut moves the selection to the clipboard and removes it from the
                             ' text.
                             Assert.DoesNotContain("Q21", oMain.txtResults1.Text)
                             oMain.txtTableSearch.Text = "NOPE"
                             oMain.btnTableSearch.PerformClick()
                         End Sub)
            ' The host collects the not-found message, and it is checked after Invoke has
            ' returned.
            Assert.Contains("Search text was not found.", oHost.Messages)
            Dim aBefore() As String = PdfFiles()
            ' Printing the table must produce a PDF that holds Q53, the code of the last tube.
            oMain.Invoke(Sub() oMain.btnTablePrint.PerformClick())
            Dim sTablePdf As String = NewPdf(aBefore)
            Assert.Contains("Q53", PdfText(sTablePdf))
            aBefore = PdfFiles()
            oMain.Invoke(Sub() oMain.dgRack1.Rows(0).Cells(1).Value = Nothing)
            ' BeginInvoke is used because this item then waits on a print dialog, which would hold
            ' an Invoke call until the dialog closed.
            oMain.BeginInvoke(Sub() oMain.ToolStripMenuItem2.PerformClick())
            Dim oPrintDialog As Form = Nothing
            Dim dtEnd As Date = Now.AddSeconds(20)
            Do While oPrintDialog Is Nothing AndAlso Now < dtEnd
                ' The dialog is found by its type name, polling every 200 ms for up to 20 seconds.
                oPrintDialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType.Name = "DialogForm")
                Threading.Thread.Sleep(200)
            Loop
            ' Setting DialogResult on the dialog's own thread closes it as if OK were pressed, and
            ' printing goes on.
            oPrintDialog.Invoke(Sub() oPrintDialog.DialogResult = DialogResult.OK)
            Dim sGridText As String = PdfText(NewPdf(aBefore))
            ' The grid print carries the fixed rack ID and the codes, Q43 among them.
            Assert.Contains("Rack ID PRINT-ME", sGridText)
            Assert.Contains("Q43", sGridText)
        End Using
    End Sub

    <Fact>
    Public Sub TubeSearchAboutAndShutdown()
        Using oHost As New ProgramHost
            Dim oMain As frmMain = ScanRack(oHost)
            oMain.Invoke(Sub() oMain.mnuSearch.PerformClick())
            Dim oSearch As frmSearch = oHost.WaitForm(Of frmSearch)()
            oSearch.Invoke(Sub()
                               oSearch.txtFindTube.Text = "q21"
                               oSearch.btnFindTube.PerformClick()
                               ' B:3 is the row letter and column number, and the matching rack
                               ' cell, row index 1 and column index 2, is selected too.
                               Assert.Equal("Location: B:3", oSearch.lblResult.Text)
                               Assert.True(oMain.dgRack1.Rows(1).Cells(2).Selected)
                               oSearch.txtFindTube.Text = "742"
                               oSearch.btnFindTube.PerformClick()
                               ' 742 matches 00742 only once leading zeros are ignored; without
                               ' that it is not found.
                               Assert.Equal("Tube Not Found", oSearch.lblResult.Text)
                               oSearch.chkIgnoreLeadingZeros.Checked = True
                               oSearch.btnFindTube.PerformClick()
                               Assert.Equal("Location: C:4", oSearch.lblResult.Text)
                               oSearch.txtFindTube.Text = ""
                               oSearch.btnFindTube.PerformClick()
                               ' An empty search leaves the last result in place.
                               Assert.Equal("Location: C:4", oSearch.lblResult.Text)
                               oSearch.Close()
                           End Sub)
            oMain.BeginInvoke(Sub() oMain.mnuAbout.PerformClick())
            Dim oAbout As frmSplash = oHost.WaitForm(Of frmSplash)()
            ProgramHost.WaitUntil(oAbout, Function() Not oAbout.timFade.Enabled)
            ' OnClick is protected, so it is reached by reflection to click the picture as a user
            ' would; the window is then expected to close.
            oAbout.Invoke(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oAbout.PictureBox1, New Object() {EventArgs.Empty}))
            ProgramHost.WaitUntil(oMain, Function() oAbout.IsDisposed OrElse Not oAbout.Visible, 30000)
            ' The host gives this answer to the shutdown question; with No, the program must still
            ' be running when the 2000 wait ends.
            oHost.Answer = DialogResult.No
            oMain.Invoke(Sub() oMain.btnShutDown.PerformClick())
            Assert.False(oHost.Ended(2000))
            oHost.Answer = DialogResult.Yes
            ' BeginInvoke is used because a Yes ends the program, and an Invoke call could be left
            ' waiting on a form that is gone.
            oMain.BeginInvoke(Sub() oMain.btnShutDown.PerformClick())
            Assert.True(oHost.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub PrintedRowsStayAboveTheFooterOfAFullPage()
        Dim oForm As New Form, dg As New DataGridView
        oForm.Controls.Add(dg)
        dg.DefaultCellStyle.Font = New Font(FontFamily.GenericSansSerif, 9)
        For c As Integer = 1 To 6
            dg.Columns.Add("c" & c, c.ToString())
            dg.Columns(c - 1).DefaultCellStyle = dg.DefaultCellStyle.Clone()
        Next
        ' A custom rack of 26 rows, the most there can be, fills more than a landscape page.
        For r As Integer = 0 To 25
            dg.Rows.Add("T1", "T2", "T3", "T4", "T5", "T6")
            dg.Rows(r).HeaderCell.Value = Chr(65 + r).ToString()
            dg.Rows(r).HeaderCell.Style.Font = dg.DefaultCellStyle.Font
        Next
        ' The document is the private _PrintDocument1 of cPrintGrid, read by reflection so that
        ' its pages can be caught.
        Dim oDocument As Printing.PrintDocument = CType(ProgramHost.GetField(New cPrintGrid With {.Dg = dg}, "_PrintDocument1"), Printing.PrintDocument)
        Dim oPreview As New Printing.PreviewPrintController
        Dim iBottom As Integer
        ' Records the bottom margin of each page as that page is printed.
        AddHandler oDocument.PrintPage, Sub(sender As Object, e As Printing.PrintPageEventArgs) iBottom = e.MarginBounds.Bottom
        ' The preview controller renders the pages to images instead of sending them to a printer.
        oDocument.PrintController = oPreview
        oDocument.DefaultPageSettings.Landscape = True
        oDocument.Print()
        ' Only the first page is checked, the one that the 26 rows overfill.
        Dim oPage As Bitmap = CType(oPreview.GetPreviewPageInfo()(0).Image, Bitmap)
        ' Between the bottom margin and the footer text, 7 units lower, nothing is drawn.
        For y As Integer = iBottom + 1 To iBottom + 5
            For x As Integer = 0 To oPage.Width - 1
                ' A pixel counts as drawn when it is not fully transparent and is below half
                ' brightness, and every x across the page is checked.
                Assert.False(oPage.GetPixel(x, y).A > 0 AndAlso oPage.GetPixel(x, y).GetBrightness() < 0.5, "Drawn at " & x & "," & y)
            Next
        Next
        oForm.Dispose()
    End Sub

End Class
