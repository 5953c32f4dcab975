Partial Public Class frmSetScanArea

    ''' <summary>
    ''' Side length of each square resize handle in picture-box pixels. MouseMove also uses it as
    ''' the smallest width and height a resize may leave, and as the margin around the rectangle for
    ''' hover detection.
    ''' </summary>
    Private Const AdornmentSize As Single = 6

    ''' <summary>
    ''' The eight resize handles, clockwise from the top left corner, in the order that
    ''' SetAdornmentCursor gives their cursors.
    ''' </summary>
    Private Sub CalcAdornments()
        ' Each handle is centred on its anchor point, so it starts half a size up and left. For
        ' example, a corner at (100, 50) gives a handle from (97, 47) to (103, 53).
        Dim fHalf As Single = AdornmentSize / 2
        Dim fMidX As Single = DragRect.X + DragRect.Width / 2
        Dim fMidY As Single = DragRect.Y + DragRect.Height / 2
        Dim aPoints() As PointF = {New PointF(DragRect.Left, DragRect.Top), New PointF(fMidX, DragRect.Top), _
                                   New PointF(DragRect.Right, DragRect.Top), New PointF(DragRect.Right, fMidY), _
                                   New PointF(DragRect.Right, DragRect.Bottom), New PointF(fMidX, DragRect.Bottom), _
                                   New PointF(DragRect.Left, DragRect.Bottom), New PointF(DragRect.Left, fMidY)}
        ' The handles are rebuilt from DragRect on every call, so this must run after any change
        ' to DragRect and before hit-testing or drawing them.
        ReDim Adornments(7)
        For i As Integer = 0 To 7
            Adornments(i) = New RectangleF(aPoints(i).X - fHalf, aPoints(i).Y - fHalf, AdornmentSize, AdornmentSize)
        Next
    End Sub

    ''' <summary>
    ''' One cell for each tube position of the rack inside the rectangle, row by row.
    ''' </summary>
    Private Sub CalcGrid()
        ' Clamping to 1 means a zero row or column count still gives one cell covering the whole
        ' rectangle rather than an empty grid or an infinite cell size. For example, 12 columns on
        ' a 240-wide rectangle give 20-wide cells.
        Dim iGridCols As Integer = Math.Max(iCols, 1)
        Dim iGridRows As Integer = Math.Max(iRows, 1)
        Dim fCellWidth As Single = DragRect.Width / iGridCols
        Dim fCellHeight As Single = DragRect.Height / iGridRows
        ReDim Grid(iGridCols * iGridRows - 1)
        For iRow As Integer = 0 To iGridRows - 1
            For iCol As Integer = 0 To iGridCols - 1
                ' Cells are stored row by row at index row * columns + column. With 12 columns,
                ' row 1, column 0 is index 12.
                Grid(iRow * iGridCols + iCol) = New RectangleF(DragRect.X + iCol * fCellWidth, DragRect.Y + iRow * fCellHeight, fCellWidth, fCellHeight)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The handle under the point, or -1.
    ''' </summary>
    Private Function HitAdornment(ByVal pt As Point) As Integer
        If Adornments Is Nothing Then Return -1
        For i As Integer = 0 To Adornments.GetUpperBound(0)
            Dim rHit As RectangleF = Adornments(i)
            ' RectangleF is a structure, so inflating this copy leaves Adornments unchanged. Each
            ' 6-pixel handle is hit anywhere in a 10-pixel square. Where squares overlap, the
            ' first handle in clockwise order wins.
            rHit.Inflate(2, 2)
            If rHit.Contains(pt) Then Return i
        Next
        Return -1
    End Function

    Private Sub picFullScan_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Only the left button starts a drag or resize; other buttons leave the previous flags as
        ' they were.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return
        MousePos = e.Location
        ' Handles are tested before the body, so a press on a handle that also lies inside the
        ' rectangle resizes rather than moves.
        ActiveAdornment = HitAdornment(e.Location)
        RectResizing = ActiveAdornment <> -1
        RectDragging = Not RectResizing AndAlso DragRect.Contains(e.Location)
    End Sub

    Private Sub picFullScan_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' This is the movement since the last handled event, because MousePos is reset after every
        ' drag or resize step.
        Dim fDX As Single = e.X - MousePos.X
        Dim fDY As Single = e.Y - MousePos.Y
        If RectDragging Then
            DragRect.Offset(fDX, fDY)
        ElseIf RectResizing Then
            Dim fLeft As Single = DragRect.Left, fTop As Single = DragRect.Top
            Dim fRight As Single = DragRect.Right, fBottom As Single = DragRect.Bottom
            Select Case ActiveAdornment
                ' The handle indices follow the clockwise order of CalcAdornments: 0, 6 and 7 are
                ' on the left edge, 2, 3 and 4 on the right. Handles 1 and 5 change no X, and 3
                ' and 7 change no Y.
                Case 0, 6, 7 : fLeft += fDX
                Case 2, 3, 4 : fRight += fDX
            End Select
            Select Case ActiveAdornment
                Case 0, 1, 2 : fTop += fDY
                Case 4, 5, 6 : fBottom += fDY
            End Select
            ' A step that would make the box narrower or shorter than AdornmentSize is dropped
            ' whole, yet MousePos still advances, so the lost movement is not replayed. For
            ' example, width 8 with fDX of -3 on the right handle gives 5, and the width stays 8.
            If fRight - fLeft >= AdornmentSize AndAlso fBottom - fTop >= AdornmentSize Then
                DragRect = RectangleF.FromLTRB(fLeft, fTop, fRight, fBottom)
            End If
        Else
            ' With no drag or resize under way, this only gives hover feedback. The handle under
            ' the pointer and whether the pointer lies within AdornmentSize of the rectangle
            ' decide the cursor.
            ActiveAdornment = HitAdornment(e.Location)
            Dim rOuter As RectangleF = DragRect
            rOuter.Inflate(AdornmentSize, AdornmentSize)
            MouseInRect = rOuter.Contains(e.Location)
            SetAdornmentCursor()
            picFullScan.Invalidate()
            Return
        End If
        ' Handles and grid are recomputed from the new DragRect before repainting, so the drawn
        ' cells follow each step.
        MousePos = e.Location
        CalcAdornments()
        CalcGrid()
        picFullScan.Invalidate()
    End Sub

End Class
