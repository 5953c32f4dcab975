Imports System.Reflection

Public Class ScanAreaTests

    ''' <summary>
    ''' OnMouseDown, OnMouseMove and OnMouseUp are protected members of Control, so reflection calls
    ''' them directly, and the picture box's handlers receive a left-button event at the point
    ''' rounded by CInt.
    ''' </summary>
    Private Shared Sub Mouse(ByVal oPicture As PictureBox, ByVal sEvent As String, ByVal x As Single, ByVal y As Single)
        GetType(Control).GetMethod("On" & sEvent, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oPicture, New Object() {New MouseEventArgs(MouseButtons.Left, 1, CInt(x), CInt(y), 0)})
    End Sub

    ''' <summary>
    ''' The handlers see one jump from ptFrom to ptTo between press and release, with no points in
    ''' between.
    ''' </summary>
    Private Shared Sub Drag(ByVal oPicture As PictureBox, ByVal ptFrom As PointF, ByVal ptTo As PointF)
        Mouse(oPicture, "MouseDown", ptFrom.X, ptFrom.Y)
        Mouse(oPicture, "MouseMove", ptTo.X, ptTo.Y)
        Mouse(oPicture, "MouseUp", ptTo.X, ptTo.Y)
    End Sub

    <Fact>
    Public Sub RescanDragResizeAndSaveGiveTheNextScansCrop()
        Dim aCodes(11, 7) As String
        aCodes(0, 0) = "AREA1"
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ProgramHost.BeginBehindHardwareCheck(oMain, MakeBed(aCodes, New RectangleF(0.87, 1.29, 2.84, 4.25)))
            oMain.Invoke(Sub() oMain.cboRackSize1.SelectedIndex = 0)
            oMain.BeginInvoke(Sub() oMain.mnuSetScanArea.PerformClick())
            Dim oArea As frmSetScanArea = oHost.WaitForm(Of frmSetScanArea)()
            ' Index 0 of the rack size list is the 96-position 12 x 8 rack, and its name appears
            ' in the form's title.
            Assert.Contains("[96 (12 x 8)]", CStr(oArea.Invoke(Function() oArea.Text)))
            oArea.Invoke(Sub() oArea.mnuSystemReScan.PerformClick())
            ' The rescan fills picFullScan later, so the test waits up to 60 s for an image.
            ProgramHost.WaitUntil(oArea, Function() oArea.picFullScan.Image IsNot Nothing, 60000)
            Dim fW As Single, fH As Single
            oArea.Invoke(Sub()
                             fW = oArea.picFullScan.Width
                             fH = oArea.picFullScan.Height
                             Dim rStart As RectangleF = CType(ProgramHost.GetField(oArea, "DragRect"), RectangleF)
                             ' DragRect is in picture pixels and the bed is 4.5 in wide, so the
                             ' default 0.87 in left edge sits at 0.87 * fW / 4.5 px; with fW =
                             ' 450, that is 87 px.
                             Assert.Equal(0.87 * fW / 4.5, rStart.X, 1)
                             Dim ptCentre As New PointF(rStart.X + rStart.Width / 2, rStart.Y + rStart.Height / 2)
                             ' A press at the rectangle's centre moves it by 30 px right and 15 px
                             ' down without changing its size.
                             Drag(oArea.picFullScan, ptCentre, New PointF(ptCentre.X + 30, ptCentre.Y + 15))
                             Dim rMoved As RectangleF = CType(ProgramHost.GetField(oArea, "DragRect"), RectangleF)
                             ' A press on the bottom-right corner resizes the rectangle by 45 x 30
                             ' px and keeps its left and top edges.
                             Drag(oArea.picFullScan, New PointF(rMoved.Right, rMoved.Bottom), New PointF(rMoved.Right + 45, rMoved.Bottom + 30))
                             oArea.mnuSaveClose.PerformClick()
                         End Sub)
            ' Saving writes a settings file named after the rack size.
            ProgramHost.WaitUntil(oMain, Function() File.Exists(modGlobal.sConfigFolder & "/RackSettings96 (12 x 8).xml"))
            ' Gives the save time to finish its remaining steps before the settings are read from
            ' the test thread.
            Threading.Thread.Sleep(1000)
            ' Pixel changes turn back into inches at 4.5 / fW across and 6.5 / fH down, rounded to
            ' 2 places; with fW = 450, the 45 px drag adds 0.45 in, giving a width of 3.29.
            Dim fWidth As Single = CSng(Math.Round(2.84 + 45 * 4.5 / fW, 2))
            Assert.Equal(CSng(Math.Round(0.87 + 30 * 4.5 / fW, 2)), modGlobal.oRackSettings.R1Left)
            Assert.Equal(CSng(Math.Round(1.29 + 15 * 6.5 / fH, 2)), modGlobal.oRackSettings.R1Top)
            Assert.Equal(fWidth, modGlobal.oRackSettings.R1Width)
            Assert.Equal(CSng(Math.Round(4.25 + 30 * 6.5 / fH, 2)), modGlobal.oRackSettings.R1Height)
            ' The value is written with the invariant culture, so it is compared with a point as
            ' the decimal separator.
            Assert.Contains("<Setting Name=""R1Width"">" & fWidth.ToString(Globalization.CultureInfo.InvariantCulture) & "</Setting>", File.ReadAllText(modGlobal.sConfigFolder & "\RackSettings96 (12 x 8).xml"))
            oMain.Invoke(Sub() oMain.btnScan.PerformClick())
            ProgramHost.WaitUntil(oMain, Function() oMain.btnScan.Enabled, 60000)
            ' Single throws if the scan left no Rack*.bmp or more than one.
            Dim sImage As String = Directory.GetFiles(modGlobal.sImagesFolder.Replace("\", "/"), "Rack*.bmp").Single()
            Using oImage As Image = Image.FromFile(sImage)
                ' The cropped image should be the saved width in inches at 300 dpi, allowing 2 px
                ' for rounding.
                Assert.InRange(oImage.Width, fWidth * 300 - 2, fWidth * 300 + 2)
            End Using
            ' A moved area that is discarded leaves the saved one in use.
            oMain.BeginInvoke(Sub() oMain.mnuSetScanArea.PerformClick())
            oArea = oHost.WaitForm(Of frmSetScanArea)()
            oArea.Invoke(Sub() oArea.mnuSystemReScan.PerformClick())
            ProgramHost.WaitUntil(oArea, Function() oArea.picFullScan.Image IsNot Nothing, 60000)
            oArea.Invoke(Sub()
                             Dim rSaved As RectangleF = CType(ProgramHost.GetField(oArea, "DragRect"), RectangleF)
                             Dim ptCentre As New PointF(rSaved.X + rSaved.Width / 2, rSaved.Y + rSaved.Height / 2)
                             ' This time the rectangle is moved 40 px across, and the form is
                             ' closed without saving.
                             Drag(oArea.picFullScan, ptCentre, New PointF(ptCentre.X + 40, ptCentre.Y))
                             oArea.mnuSystemClose.PerformClick()
                         End Sub)
            ProgramHost.WaitUntil(oMain, Function() Not oArea.Visible)
            ' The in-memory left edge and the file both still hold the first save's values.
            Assert.Equal(CSng(Math.Round(0.87 + 30 * 4.5 / fW, 2)), modGlobal.oRackSettings.R1Left)
            Assert.Contains("<Setting Name=""R1Width"">" & fWidth.ToString(Globalization.CultureInfo.InvariantCulture) & "</Setting>", File.ReadAllText(modGlobal.sConfigFolder & "\RackSettings96 (12 x 8).xml"))
        End Using
    End Sub

    <Fact>
    Public Sub GridCellsAndHandlesFollowTheRectangle()
        ' The form is built but never shown; setting its column and row counts and DragRect
        ' directly lets the layout methods run without a scan.
        Dim oArea As New frmSetScanArea With {.iCols = 4, .iRows = 2}
        ' An 80 x 40 rectangle split into 4 x 2 cells makes each cell 20 x 20.
        ProgramHost.SetField(oArea, "DragRect", New RectangleF(10, 20, 80, 40))
        ProgramHost.Invoke(oArea, "CalcAdornments")
        ProgramHost.Invoke(oArea, "CalcGrid")
        Dim aGrid() As RectangleF = CType(ProgramHost.GetField(oArea, "Grid"), RectangleF())
        Assert.Equal(8, aGrid.Length)
        ' Cell 1 starts at x = 10 + 20 = 30 on the first row, so the cells are numbered row by
        ' row.
        Assert.Equal(New RectangleF(30, 20, 20, 20), aGrid(1))
        ' The last cell, index 7, is the fourth column of the second row: x = 10 + 3 * 20 = 70, y
        ' = 20 + 20 = 40.
        Assert.Equal(New RectangleF(70, 40, 20, 20), aGrid(7))
        ' A point on the top-left corner hits handle 0.
        Assert.Equal(0, ProgramHost.Invoke(oArea, "HitAdornment", New Point(10, 20)))
        ' The point (91, 61) lies 1 px outside the bottom-right corner (90, 60) and still hits
        ' handle 4, so handles take points near them.
        Assert.Equal(4, ProgramHost.Invoke(oArea, "HitAdornment", New Point(91, 61)))
        ' The point (9, 40) is at the middle of the left edge, which is handle 7; these values fit
        ' handles numbered clockwise from the top-left corner.
        Assert.Equal(7, ProgramHost.Invoke(oArea, "HitAdornment", New Point(9, 40)))
        ' The centre of the rectangle hits no handle, which is reported as -1.
        Assert.Equal(-1, ProgramHost.Invoke(oArea, "HitAdornment", New Point(50, 40)))
        ' The form was never shown, so the test disposes of it itself.
        oArea.Dispose()
    End Sub

End Class
