' Lets the user set a rack's region of interest (ROI) on a scanned image. A caller sets sRackType,
' frameWidth and frameHeight, shows the form and handles the Scan event. ProcessImage shows a scan
' at half size and places DragRect by scaling the oRackSettings R1 values from frame units to
' picture-box pixels. The mouse handlers and the Paint handler share DragRect and the drag flags.
' Each mouse-up scales DragRect back into oRackSettings. Save and Close end the dialog with Yes or
' No, and Rescan discards the current image and setup.bmp, then raises Scan again.
Imports System.Math

Partial Public Class frmSetScanArea

    Friend iCols As Integer
    Friend iRows As Integer
    Friend sRackType As String

    Private OpticPro_Device As Atalasoft.Twain.Device
    ''' <summary>
    ''' Size of the full frame in the units stored in oRackSettings; the ratio frameWidth /
    ''' picFullScan.Width converts between those units and picture-box pixels in both directions.
    ''' </summary>
    Friend frameWidth As Single
    Friend frameHeight As Single

    ''' <summary>
    ''' The ROI in picFullScan pixel coordinates; the settings hold the same rectangle in frame
    ''' units.
    ''' </summary>
    Private DragRect As RectangleF
    Private Adornments() As RectangleF
    Private Grid() As RectangleF

    Private MouseInRect As Boolean
    Private RectDragging As Boolean
    Private RectResizing As Boolean
    ''' <summary>
    ''' Index 0 to 7 of the handle under the pointer, or -1 for none; SetAdornmentCursor maps it to
    ''' a cursor.
    ''' </summary>
    Private ActiveAdornment As Integer
    Private MousePos As Point
    Private BackBrush As SolidBrush
    ''' <summary>
    ''' Index 0 is the solid pen used when the pointer is outside the ROI, and index 1 is the dashed
    ''' pen used while it is inside; both are created in LoadImage.
    ''' </summary>
    Private LinePen(1) As Pen

    Public Sub New()
        InitializeComponent()
        AddHandler picFullScan.MouseMove, AddressOf picFullScan_MouseMove
        AddHandler picFullScan.MouseDown, AddressOf picFullScan_MouseDown
    End Sub

    Private Sub frmSetScanArea_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' sRackType must be assigned before the form loads, because the title is built only
            ' here.
            Me.Text = "Set Rack ROI for Rack Type: [" & sRackType & "]"
            ' Drops any image left from a previous showing, so Paint, which exits when Image is
            ' Nothing, draws nothing until ProcessImage supplies a scan.
            If picFullScan.Image IsNot Nothing Then
                picFullScan.Image.Dispose()
                picFullScan.Image = Nothing
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub SetAdornmentCursor()
        Try
            ' -1 means no handle is active, so the pointer goes back to the default arrow.
            If ActiveAdornment = -1 Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
            ' Handles 0 and 4 share the NW-SE cursor and 2 and 6 the NE-SW cursor; 1 and 5 resize
            ' vertically and 3 and 7 horizontally. Any other value leaves the cursor as it was.
            Select Case ActiveAdornment
                Case 0
                    Me.Cursor = Cursors.SizeNWSE
                Case 1
                    Me.Cursor = Cursors.SizeNS
                Case 2
                    Me.Cursor = Cursors.SizeNESW
                Case 3
                    Me.Cursor = Cursors.SizeWE
                Case 4
                    Me.Cursor = Cursors.SizeNWSE
                Case 5
                    Me.Cursor = Cursors.SizeNS
                Case 6
                    Me.Cursor = Cursors.SizeNESW
                Case 7
                    Me.Cursor = Cursors.SizeWE
            End Select
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub
    Public Event Scan()
    Private Sub ScanImage()
        Try
            ' Handlers run synchronously here, so an exception from the scan handler is caught and
            ' traced instead of reaching the menu click.
            RaiseEvent Scan()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Public Sub ProcessImage(ByVal iImage As Bitmap)
        Dim oImage As Bitmap
        Try
            ' Works on a copy, so the caller remains free to dispose the bitmap it passed in.
            oImage = New Bitmap(iImage)
            ' The box shows the scan at half size; the Double result is rounded to Integer, so a
            ' 1001-pixel-high scan gives 500 (500.5 rounds to even).
            picFullScan.Height = oImage.Height / 2
            picFullScan.Width = oImage.Width / 2
            picFullScan.SizeMode = PictureBoxSizeMode.StretchImage
            picFullScan.Image = oImage
            With oRackSettings
                ' Scales frame units to box pixels: with frameWidth 1000 and a box width of 500
                ' the ratio is 2, so an R1Left of 200 places DragRect.X at 100.
                DragRect.X = .R1Left / (frameWidth / picFullScan.Width)
                DragRect.Y = .R1Top / (frameHeight / picFullScan.Height)
                DragRect.Width = .R1Width / (frameWidth / picFullScan.Width)
                DragRect.Height = .R1Height / (frameHeight / picFullScan.Height)
            End With
            CalcAdornments()
            CalcGrid()
            picFullScan.Invalidate()
            ' Clears only the local reference; the PictureBox still holds the bitmap.
            oImage = Nothing
            GC.Collect()
            ' Runs before the queued repaint, so the pens Paint needs exist by the time it draws.
            LoadImage()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub LoadImage()
        Try

            ' New brush and pens are created on every call.
            BackBrush = New SolidBrush(Color.FromArgb(128, SystemColors.Highlight))
            LinePen(0) = New Pen(Color.Red)
            LinePen(1) = New Pen(Color.Red)
            LinePen(1).DashPattern = New Single() {5, 3}

            CalcAdornments()
            CalcGrid()

            ' Double buffering and user painting on the form reduce flicker while the ROI is
            ' redrawn.
            Me.SetStyle(ControlStyles.ResizeRedraw Or _
                        ControlStyles.AllPaintingInWmPaint Or _
                        ControlStyles.UserPaint Or _
                        ControlStyles.DoubleBuffer, True)


        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub frmSetScanArea_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picFullScan.MouseUp
        Dim oRSettings As cRackSettings
        Try
            ' Only a left-button release ends a drag or resize; the repaint shows the rectangle in
            ' its released state.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                RectDragging = False
                RectResizing = False
                picFullScan.Invalidate()
            End If

            ' The ROI is written back on every mouse-up, whatever the button, so oRackSettings
            ' tracks the rectangle as of the last release.
            oRSettings = oRackSettings
            With oRSettings
                ' Inverse of the scaling in ProcessImage: DragRect.Left 100 with ratio 2 gives
                ' 200, written as "200.00". The 00.00 format keeps at least two integer digits, so
                ' 5.3 becomes "05.30".
                .R1Left = (DragRect.Left * (frameWidth / picFullScan.Width)).ToString("00.00")
                .R1Top = (DragRect.Top * (frameHeight / picFullScan.Height)).ToString("00.00")
                .R1Width = (DragRect.Width * (frameWidth / picFullScan.Width)).ToString("00.00")
                .R1Height = (DragRect.Height * (frameHeight / picFullScan.Height)).ToString("00.00")
            End With

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub picFullScan_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picFullScan.Paint
        Dim gr As Graphics
        Try

            ' Nothing is drawn over an empty box, which also keeps Paint from using the pens
            ' before LoadImage has created them.
            If picFullScan.Image Is Nothing Then Exit Sub

            gr = e.Graphics

            ' Outside the ROI only the solid outline and grid are drawn; inside it, the outline
            ' turns dashed and the resize handles appear.
            If MouseInRect = False Then
                gr.DrawRectangle(LinePen(0), DragRect.X, DragRect.Y, DragRect.Width, DragRect.Height)
                gr.DrawRectangles(Pens.Red, Grid)
                Exit Sub
            End If


            gr.DrawRectangle(LinePen(1), DragRect.X, DragRect.Y, DragRect.Width, DragRect.Height)
            gr.DrawRectangles(Pens.White, Adornments)
            gr.DrawRectangles(Pens.Red, Grid)


        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuSystemSaveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveClose.Click
        Try
            SaveSettings()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Public Sub SaveSettings()
        Try
            ' The settings are already in oRackSettings from the last mouse-up; Yes lets the
            ' caller tell this apart from the No set by the Close menu item.
            Me.DialogResult = Windows.Forms.DialogResult.Yes
            Me.Close()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuSystemClose_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSystemClose.Click
        Try
            ' The TWAIN device is closed only when it is in the Enabled state, and any error while
            ' closing it is ignored so the dialog still ends.
            If OpticPro_Device IsNot Nothing Then
                Try
                    If OpticPro_Device.State = Atalasoft.Twain.TwainState.Enabled Then
                        OpticPro_Device.Close()
                    End If
                Catch ex As Exception
                End Try
            End If
            GC.Collect()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
        ' Set outside the Try so the result is No even if the cleanup above fails; on a form shown
        ' with ShowDialog this also closes it.
        Me.DialogResult = Windows.Forms.DialogResult.No
    End Sub

    Private Sub mnuSystemReScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemReScan.Click
        Try
            ' The two Try blocks are separate, so a failure disposing the old image does not stop
            ' the file deletion and rescan.
            If picFullScan.Image IsNot Nothing Then
                picFullScan.Image.Dispose()
                picFullScan.Image = Nothing
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try

        Try
            With New IO.FileInfo(sImagesFolder & "\setup.bmp")
                If .Exists Then
                    .Delete()
                End If
            End With
            GC.Collect()
            ScanImage()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try

    End Sub

    Private Sub picFullScan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picFullScan.Click

    End Sub
End Class
