Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' Prints the DataGridView given through Dg as a rack grid, one page at a time. Dg must be set
''' before PrintGrid is called, because BeginPrint and every page read from it.
''' </summary>
Public Class cPrintGrid

    Private WithEvents PrintDocument1 As New PrintDocument
    Private WithEvents PrintDialog1 As New PrintDialog

    Private oStringFormat As StringFormat
    Private oStringFormatComboBox As StringFormat
    Private oButton As Button
    Private oCheckbox As CheckBox
    Private oComboBox As ComboBox

    ''' <summary>
    ''' Int16, so the row header width plus all column widths must stay at or below 32767.
    ''' </summary>
    Private nTotalWidth As Int16
    ''' <summary>
    ''' Index of the next grid row to print. It carries across PrintPage calls, so each page
    ''' resumes where the previous one stopped.
    ''' </summary>
    Private nRowPos As Int16
    ''' <summary>
    ''' True while the next row drawn is the first on a page, so the rack heading and column
    ''' headers get drawn first.
    ''' </summary>
    Private NewPage As Boolean
    ''' <summary>
    ''' Page being printed, starting at 1. Page 1 rebuilds the column layout.
    ''' </summary>
    Private nPageNo As Int16
    Private Header As String = "Rack ID: "
    Private sUserName As String = "User ID: "
    Private oDG As DataGridView = Nothing
    Private sRackID As String = String.Empty
    Private sUserID As String = String.Empty

    Public WriteOnly Property Dg() As DataGridView
        Set(ByVal value As DataGridView)
            oDG = value
        End Set
    End Property

    Public WriteOnly Property RackID() As String
        Set(ByVal value As String)
            sRackID = "Rack ID " & value
        End Set
    End Property
    Public WriteOnly Property UserID() As String
        Set(ByVal value As String)
            sUserID = "User ID: " & value
        End Set
    End Property
    ''' <summary>
    ''' Runs once per Print call, before the first page. Resetting the page number and row
    ''' position here makes a second print start from the top again. Errors are only traced.
    ''' </summary>
    Private Sub PrintDocument1_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDocument1.BeginPrint
        Try
            ' Set the printing format for the cells
            ' Here we set the text format to be centered and disable wrapping (for performance)
            ' You can set other formattings as desired
            Me.oStringFormat = New StringFormat()
            ' Text starts at the cell's left edge and is centred vertically. No NoWrap flag is
            ' set on this format, so long text can wrap within the row height before it is
            ' trimmed with an ellipsis.
            oStringFormat.Alignment = StringAlignment.Near
            oStringFormat.LineAlignment = StringAlignment.Center
            oStringFormat.Trimming = StringTrimming.EllipsisCharacter
            ' NoClip: Mono prints text away from its layout rectangle, so clipping to it hid every cell.
            oStringFormat.FormatFlags = StringFormatFlags.NoClip

            oStringFormatComboBox = New StringFormat()
            oStringFormatComboBox.LineAlignment = StringAlignment.Center
            oStringFormatComboBox.FormatFlags = StringFormatFlags.NoWrap
            oStringFormatComboBox.Trimming = StringTrimming.EllipsisCharacter
            ' Allocate the buttons and checkboxes for the column-type cells
            Me.oButton = New Button
            Me.oCheckbox = New CheckBox
            Me.oComboBox = New ComboBox

            ' Determine the total width of the table
            Me.nTotalWidth = Me.oDG.RowHeadersWidth   ' Add the width of the RowHeaders if you want to print these as well
            ' Example: row headers 41 plus twelve columns of 50 gives 641.
            For Each oColumn As DataGridViewColumn In Me.oDG.Columns
                Me.nTotalWidth += oColumn.Width
            Next
            Me.nPageNo = 1
            Me.NewPage = True
            Me.nRowPos = 0
        Catch exp As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & exp.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Called once per page. Draws rows from nRowPos until the page is full, then sets
    ''' HasMorePages and returns so the framework calls it again.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim i As Integer, height As Int16, LeftMargin As Int16, CellVal As String
        Dim NewWidth As Int16, ColNo As Int16, nheight As Int16
        Dim oColumn As DataGridViewColumn, oRow As DataGridViewRow
        Dim oCell As DataGridViewCell, oCol As DataGridViewColumn
        Dim RowsPerPage As Int16

        Try
            ' Static locals belong to this instance and keep the column layout between page
            ' calls. Index 0 is the row-header column and index n is grid column n-1.
            Static ColLocations As ArrayList
            If ColLocations Is Nothing Then ColLocations = New ArrayList
            Static ColWidths As ArrayList
            If ColWidths Is Nothing Then ColWidths = New ArrayList

            Static ColTypes As ArrayList
            If ColTypes Is Nothing Then ColTypes = New ArrayList

            ' Set only while page 1 is laid out, then reused for every header and data row on
            ' later pages.
            Static RowHeight As Int16

            ' Set the top margin of the grid at the top of the page
            height = e.MarginBounds.Top
            ' Set the left margin
            LeftMargin = e.MarginBounds.Left
            ' Layout is measured once, on page 1. Later pages reuse the stored positions and
            ' widths.
            If Me.nPageNo = 1 Then

                ColLocations.Clear()
                ColWidths.Clear()
                ColTypes.Clear()
                ColLocations.Add(LeftMargin)
                ' Reduces to width * marginWidth / totalWidth, which stretches columns to fill
                ' the margin width. Example: 41 * 1000 / 641 = 63.96, floored to 63.
                NewWidth = Math.Floor(Me.oDG.RowHeadersWidth / Me.nTotalWidth * Me.nTotalWidth * (e.MarginBounds.Width / Me.nTotalWidth))
                ColWidths.Add(NewWidth)
                ' Needs at least one row. On an empty grid this throws, the catch only traces
                ' it, and the page prints blank.
                ColTypes.Add(Me.oDG.Rows(0).GetType)
                LeftMargin += NewWidth
                For Each oColumn In Me.oDG.Columns

                    NewWidth = Math.Floor(oColumn.Width / Me.nTotalWidth * Me.nTotalWidth * (e.MarginBounds.Width / Me.nTotalWidth))
                    ' Measured for every column, so the last column's wrapped header height
                    ' plus 11 becomes the height of all rows.
                    RowHeight = e.Graphics.MeasureString(oColumn.HeaderText, oColumn.InheritedStyle.Font, NewWidth).Height + 11
                    ' Save width and height of headres
                    ColLocations.Add(LeftMargin)
                    ColWidths.Add(NewWidth)
                    ColTypes.Add(oColumn.GetType)
                    LeftMargin += NewWidth
                Next
            End If
            '#############################
            ' Loop over data grid rows and print them
            '#############################

            While Me.nRowPos < Me.oDG.Rows.Count

                ' Create a reference to the current row
                oRow = Me.oDG.Rows(nRowPos)

                ' Check whether the next row, drawn one row below height, would reach past the
                ' bottom margin
                If height + RowHeight * 2 >= e.MarginBounds.Height + e.MarginBounds.Top Then

                    ' Draw the Footer
                    Me.DrawFooter(e, RowsPerPage)

                    ' The next PrintPage call redraws the rack heading and column headers.
                    Me.NewPage = True


                    Me.nPageNo += 1
                    e.HasMorePages = True
                    Return

                Else

                    ' Draw the headers if this is a new page
                    If Me.NewPage Then

                        ' Draw the Header


                        e.Graphics.DrawString(sRackID, New Font(oDG.Font, FontStyle.Bold), Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(sRackID, Me.oDG.Font, e.MarginBounds.Width).Width) / 2, e.MarginBounds.Top - e.Graphics.MeasureString(sRackID, New Font(oDG.Font, FontStyle.Bold), e.MarginBounds.Width).Height - 13)

                        ' Set the top margin of the grid at the top of the page

                        height = e.MarginBounds.Top * 2


                        ' Draw the column headres - NOTE: if you want to make the headres of Different
                        ' column  types (e.g. buttons for button-columns) you need to change here and
                        ' draw them using the appropriate type instead of the code below
                        For ColNo = 1 To Me.oDG.Columns.Count
                            ' Starts at 1 because slot 0 is the row-header column, which stays
                            ' blank on the header row.
                            e.Graphics.FillRectangle(New SolidBrush(Drawing.Color.LightGray), New Rectangle(ColLocations(ColNo), height, ColWidths(ColNo), RowHeight))
                            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(ColLocations(ColNo), height, ColWidths(ColNo), RowHeight))
                            e.Graphics.DrawString(Me.oDG.Columns(ColNo - 1).HeaderText, Me.oDG.Columns(ColNo - 1).InheritedStyle.Font, New SolidBrush(Me.oDG.Columns(ColNo - 1).InheritedStyle.ForeColor), New RectangleF(ColLocations(ColNo), height, ColWidths(ColNo), RowHeight), oStringFormat)
                        Next

                        Me.NewPage = False
                    End If

                    ' Advanced before the row is drawn, so the first data row sits just below
                    ' the header row.
                    height += RowHeight

                    ' Draw the cells of the current row
                    'for odd rows you could use different colors for better readability
                    ColNo = 0

                    ' A row whose header cell has no value draws nothing, but still takes a
                    ' band of RowHeight and is still counted.
                    If oRow.HeaderCell.Value Is Nothing = False Then
                        e.Graphics.FillRectangle(New SolidBrush(Drawing.Color.LightGray), New Rectangle(ColLocations(ColNo), height, ColWidths(ColNo), RowHeight))
                        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(ColLocations(ColNo), height, ColWidths(ColNo), RowHeight))
                        CellVal = oRow.HeaderCell.Value.ToString
                        e.Graphics.DrawString(oRow.HeaderCell.Value.ToString(), oRow.HeaderCell.InheritedStyle.Font, New SolidBrush(oRow.HeaderCell.InheritedStyle.ForeColor), New RectangleF(ColLocations(ColNo), height, ColWidths(ColNo), RowHeight), oStringFormat)

                        For i = 0 To Me.oDG.Columns.Count - 1
                            oCell = oRow.Cells(i)
                            ' An empty cell prints as blank.
                            e.Graphics.DrawString(Convert.ToString(oCell.Value), oCell.InheritedStyle.Font, New SolidBrush(oCell.InheritedStyle.ForeColor), New RectangleF(ColLocations(i + 1), height, ColWidths(i + 1), RowHeight), oStringFormat)
                            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(ColLocations(i + 1), height, ColWidths(i + 1), RowHeight))

                        Next
                    End If

                    ' RowsPerPage is a local, so it counts only the rows drawn on the current
                    ' page.
                    Me.nRowPos += 1
                    RowsPerPage += 1
                    ' increases the number of rows that fit on this page
                End If

            End While
            ' Last page. HasMorePages False ends the print job.
            DrawFooter(e, RowsPerPage)
            e.HasMorePages = False
        Catch exp As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Draws below the bottom margin. The user ID goes right-aligned and the date left-aligned
    ''' 7 units down, with the origin line centred 24 units lower.
    ''' </summary>
    Private Sub DrawFooter(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal RowsPerPage As Int32)
        Try

            Dim PageInfo As String = nPageNo.ToString & " of " & Math.Ceiling(Me.oDG.Rows.Count / RowsPerPage).ToString
            e.Graphics.DrawString(sUserID, Me.oDG.Font, Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(sUserID, oDG.Font, e.MarginBounds.Width).Width), e.MarginBounds.Top + e.MarginBounds.Height + 7)
            Dim s As String
            Dim sDate As String
            ' Read when each page's footer is drawn, so pages of one job can show different
            ' minutes.
            sDate = "Print Date: " & Now.ToLongDateString & " " & Now.ToShortTimeString
            e.Graphics.DrawString(sDate, Me.oDG.Font, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top + e.MarginBounds.Height + 7)
            s = "Created by Brimerel VisionMate Flatbed Scanner"
            e.Graphics.DrawString(s, Me.oDG.Font, Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(s, oDG.Font, e.MarginBounds.Width).Width) / 2, e.MarginBounds.Top + e.MarginBounds.Height + 31)
        Catch exp As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True even when the dialog is cancelled. Errors raised inside the page handlers
    ''' are traced there and do not reach this method, so True does not mean anything printed.
    ''' </summary>
    Public Function PrintGrid() As Boolean

        Try
            With Me.PrintDialog1
                ' Set before the dialog opens so landscape is preselected, then copied to the
                ' document with the rest of the chosen settings.
                .PrinterSettings.DefaultPageSettings.Landscape = True
                If .ShowDialog = DialogResult.OK Then
                    Me.PrintDocument1.PrinterSettings = PrintDialog1.PrinterSettings
                    Me.PrintDocument1.Print()
                End If
            End With
            Return True
        Catch exp As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & exp.Message)
            Return False
        End Try
    End Function
End Class
