' Exports one rack of tube codes to an .xls workbook through GemBox.Spreadsheet, with its options
' edited in a property grid. The class is also a StringConverter, and its own TypeConverter
' attributes point back at it, so GetStandardValues supplies the drop-down choices for those
' properties. SendRack reads the chosen values back as exact strings to pick a file name and one
' of four cell layouts. Callers set RackID and RackData and then call SendRack, which creates the
' directory, builds the path, handles an existing file, writes the cells and saves. GetCellStyle
' turns each code into a number-format pattern for every layout except Rack Layout.
Imports System
Imports System.Reflection
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' Because the attributes below name this class as their converter, GetStandardValues must answer
''' for each of those properties by its property name.
''' </summary>
Public Class cXL
    Inherits StringConverter
    ''' <summary>
    ''' Must equal one of the Select Case strings in SendRack exactly; any other value makes the
    ''' file name 'No FileName'.
    ''' </summary>
    Private sRackNameMethod As String = "Use Rack Name"
    '------------ Holds the directory used to stroe the data file ----------------
    Private sDirectory As String = "C:\VisionMate Results"

    '------------ Holds the file name prefix if required ----------------
    Private sFilename As String = "Brimerel Rack"
    '---------------- Holds the data for the current rack -------------
    Private sRackData(,) As String = Nothing

    '------------ Identifies if the tube rack locations should be sent as part of the data ---------------
    Private blSendLocations As Boolean = True

    '---------- Holds the date format to use when creating an output line
    Private sDateFormat As String = "ddMMyyyy"

    '---------- Holds the time format to use when creating an output line
    Private sTimeFormat As String = "HH:mm:ss"

    ''' <summary>
    ''' AddDate, AddTime and SendRackNameLine add columns to each record only in the column and row
    ''' layouts, while SendRackName writes the ID once to SpecifiedRow/SpecifiedCol in every layout.
    ''' </summary>
    Private blAddDate As Boolean = False
    Private blAddTime As Boolean = False
    Private blSendRackName As Boolean = False
    Private blSendRackNameLine As Boolean = False
    ''' <summary>
    ''' Put in front of the name that FileNameMethod chooses; colons are then stripped from the
    ''' joined name.
    ''' </summary>
    Private sFileNamePrefix As String = String.Empty
    ''' <summary>
    ''' Filled through the write-only RackID before SendRack and used for the file name, the
    ''' specified cell and the per-record rack column.
    ''' </summary>
    Private sRackID As String = String.Empty
    '------- Holds OverwriteExisting File option 
    Private blOverwriteExisting As Boolean = False
    ''' <summary>
    ''' Read only when the file exists and OverwriteExisting is False; if both options are False,
    ''' SendRack stops with a message and writes nothing.
    ''' </summary>
    Private blAddSheetifExists As Boolean = False
    '------- Holds Data Layout option string
    Private sDataLayout As String = "Formatted Rack Layout"

    '------- Holds Top Left Starting position for Tube A1 location
    Private sStartRow As String = "1"
    ''' <summary>
    ''' Column letter; only its first character counts after upper-casing, so 'C' becomes zero-based
    ''' column index 2.
    ''' </summary>
    Private sStartCol As String = "A"

    '------- Holds written rack name position values
    Private sSpecifiedRow As String = "1"
    ''' <summary>
    ''' With the default row '1', the rack ID goes to zero-based cell (0, 13).
    ''' </summary>
    Private sSpecifiedCol As String = "N"

    '-------- XL Object Model Constants
    Const xlWorkSheet As Integer = -4167

    '-------- Adds the name of the logged in user to results 
    Private blAddUser As Boolean = False
    ''' <summary>
    ''' Written as an extra per-record column in the column and row layouts when blAddUser is True.
    ''' </summary>
    Private sUserName As String = String.Empty

    ''' <summary>
    ''' Cell text that equals one of these strings exactly is coloured red (no tube) or orange (no
    ''' read); all other text is coloured black.
    ''' </summary>
    Public sNoTubeText As String = "No Tube"
    Public sNoReadText As String = "No Read"

    ''' <summary>
    ''' SendRack parses this with CInt, so text that is not a number makes the export fail inside
    ''' its Try and report an error.
    ''' </summary>
    <DisplayName("A1 Tube Row"), _
    Category("Data Format"), _
    Description("The MS Excel row in which to put the A1 position tube"), _
    TypeConverter(GetType(cXL))> _
    Public Property StartRow() As String
        Get
            Return sStartRow
        End Get
        Set(ByVal value As String)
            sStartRow = value
        End Set
    End Property

    <DisplayName("A1 Tube Column"), _
    Category("Data Format"), _
    Description("The MS Excel column in which to put the A1 position tube"), _
    TypeConverter(GetType(cXL))> _
    Public Property StartCol() As String
        Get
            Return sStartCol
        End Get
        Set(ByVal value As String)
            sStartCol = value
        End Set
    End Property

    ''' <summary>
    ''' SendRack compares this with 'Rack Layout', 'Formatted Rack Layout' and 'Column Layout'; 'Row
    ''' Layout' and any unrecognised text take its final Else branch.
    ''' </summary>
    <DisplayName("Data Layout Style"), _
    Category("Data Format"), _
    Description("Option to save the MS Excel data in column or rack layout style"), _
    TypeConverter(GetType(cXL))> _
    Public Property DataLayout() As String
        Get
            Return sDataLayout
        End Get
        Set(ByVal Value As String)
            sDataLayout = Value
        End Set
    End Property

    <DisplayName("Overwrite workbook if it exists"), _
    Category("File Format"), _
    Description("Option to overwrite the workbook if it already exists")> _
        Public Property OverwriteExisting() As Boolean
        Get
            Return blOverwriteExisting
        End Get
        Set(ByVal Value As Boolean)
            blOverwriteExisting = Value
        End Set
    End Property

    <DisplayName("Add Sheet if workbook exists"), _
    Category("File Format"), _
    Description("Option to add a new worksheet to the workbook if it already exists")> _
        Public Property AddSheetIfExists() As Boolean
        Get
            Return blAddSheetifExists
        End Get
        Set(ByVal Value As Boolean)
            blAddSheetifExists = Value
        End Set
    End Property

    <DisplayName("File Naming Method"), _
    Category("File Format"), _
    Description("Options to name the file.  Can be a fixed file name; can be named using the date and time, or can be the same as the rack id"), _
    TypeConverter(GetType(cXL))> _
    Public Property FileNameMethod() As String
        Get
            Return sRackNameMethod
        End Get
        Set(ByVal Value As String)
            sRackNameMethod = Value
        End Set
    End Property

    ''' <summary>
    ''' SendRack creates this folder if it is missing and adds a trailing backslash when it builds
    ''' the path.
    ''' </summary>
    <Category("File Format"), _
    Description("Directory in which to store the data file"), _
    Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), _
    GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Directory() As String
        Get
            Return sDirectory
        End Get
        Set(ByVal Value As String)
            sDirectory = Value
        End Set
    End Property

    <DisplayName("Filename Prefix"), _
    Description("The text with which to prefix the filename."), _
    Category("File Format")> _
        Public Property FileNamePrefix() As String
        Get
            Return sFileNamePrefix
        End Get
        Set(ByVal Value As String)
            sFileNamePrefix = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before each SendRack, because the file name, sheet cell and record columns all
    ''' read it.
    ''' </summary>
    Public WriteOnly Property RackID() As String
        Set(ByVal Value As String)
            sRackID = Value
        End Set
    End Property


    <DisplayName("Fixed File Name"), _
    Description("The fixed file name to use if the file is named using the 'Fixed File Name' option."), _
    Category("File Format")> _
    Public Property Filename() As String
        Get
            Return sFilename
        End Get
        Set(ByVal Value As String)
            sFilename = Value
        End Set
    End Property

    ''' <summary>
    ''' Indexed (row, column); SendRack takes the loop limits from GetUpperBound, so an array that
    ''' was never set makes the export fail inside its Try and show the error.
    ''' </summary>
    Public WriteOnly Property RackData() As String(,)
        Set(ByVal Value As String(,))
            sRackData = Value
        End Set
    End Property

    <DisplayName("Export Tube Rack Location to each line"), _
    Description("Option to export the rack locations for each code"), _
    Category("Data Export")> _
        Public Property SendLocations() As Boolean
        Get
            Return blSendLocations
        End Get
        Set(ByVal Value As Boolean)
            blSendLocations = Value
        End Set
    End Property

    ''' <summary>
    ''' Used by GetDate for both file names and the date column; the grid list is not exclusive, so
    ''' any .NET custom format string typed in is accepted.
    ''' </summary>
    <DisplayName("Date format"), _
    Category("Data Format"), _
    Description("Presentation style for the date information  (y = year; M = month; d = day; MMM = month abbreviation; MMMM = month full name)"), _
    TypeConverter(GetType(cXL)), _
    DefaultValue("yyyyMMdd")> _
        Public Property DateFormat() As String
        Get
            Return sDateFormat
        End Get
        Set(ByVal Value As String)
            sDateFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Colons produced by this format are removed from file names but are kept in the time cell
    ''' values.
    ''' </summary>
    <DisplayName("Time Format"), _
    Category("Data Format"), _
    Description("Presentation style for the time information (h = hour; m = minute; s = second; t = PM/AM)"), _
    TypeConverter(GetType(cXL))> _
        Public Property TimeFormat() As String
        Get
            Return sTimeFormat
        End Get
        Set(ByVal Value As String)
            sTimeFormat = Value
        End Set
    End Property

    <DisplayName("Export Date to each line"), _
    Description("Choice to export the date to each data record"), _
    Category("Data Export")> _
        Public Property AddDate() As Boolean
        Get
            Return blAddDate
        End Get
        Set(ByVal Value As Boolean)
            blAddDate = Value
        End Set
    End Property


    <DisplayName("Export Time to each line"), _
    Description("Choice to export the time to each data record"), _
    Category("Data Export")> _
        Public Property AddTime() As Boolean
        Get
            Return blAddTime
        End Get
        Set(ByVal Value As Boolean)
            blAddTime = Value
        End Set
    End Property

    <DisplayName("Export Rack Name to specified cell (below)"), _
    Description("Option to export the rack name to the specified cell"), _
    Category("Data Export")> _
        Public Property SendRackName() As Boolean
        Get
            Return blSendRackName
        End Get
        Set(ByVal Value As Boolean)
            blSendRackName = Value
        End Set
    End Property

    <DisplayName("Export Rack Name to specified cell: Row"), _
      Description("The row in which to store the rack name if enabled"), _
      Category("Data Export"), _
      TypeConverter(GetType(cXL))> _
      Public Property SpecifiedRow() As String
        Get
            Return sSpecifiedRow
        End Get
        Set(ByVal Value As String)
            sSpecifiedRow = Value
        End Set
    End Property

    <DisplayName("Export Rack Name to specified cell: Column"), _
        Description("The column in which to store the rack name if enabled"), _
        Category("Data Export"), _
        TypeConverter(GetType(cXL))> _
        Public Property SpecifiedCol() As String
        Get
            Return sSpecifiedCol
        End Get
        Set(ByVal Value As String)
            sSpecifiedCol = Value
        End Set
    End Property

    <DisplayName("Export Rack Name to each line"), _
    Description("Option to export the rack name to each line in the data file"), _
    Category("Data Export")> _
    Public Property SendRackNameLine() As Boolean
        Get
            Return blSendRackNameLine
        End Get
        Set(ByVal Value As Boolean)
            blSendRackNameLine = Value
        End Set
    End Property

    ''' <summary>
    ''' Each call reads the clock again, so date and time values on later records can differ from
    ''' those on earlier ones.
    ''' </summary>
    Private Function GetDate() As String
        Return Now.ToString(sDateFormat)
    End Function

    Private Function GetTime() As String
        Return Now.ToString(sTimeFormat)
    End Function

    ''' <summary>
    ''' Steps run in a fixed order: directory, file name, existing-file handling, then building and
    ''' saving the workbook in one Try. A directory failure is only traced, while later failures
    ''' show a message box and return without throwing to the caller.
    ''' </summary>
    Public Sub SendRack()

        '------------- Create the directory if it does not exist -----------------
        Try
            ' If creation fails, the error is only traced and the export goes on.
            Dim diDir As IO.DirectoryInfo = New IO.DirectoryInfo(sDirectory)
            If (diDir.Exists = False) Then
                diDir.Create()
            End If
        Catch exError As Exception
            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString() & " Error is: " & exError.ToString)
        End Try

        '------------- Create the file name as required ---------------
        Dim sRackName As String = String.Empty
        Dim sFilePath As String = String.Empty
        Dim sXLFileName As String = String.Empty
        ' Example: 'Use Rack Name with Date and Time' with ID 'R7' gives 'R7-', then the date
        ' text, then a time such as '14:30:05'.
        Select Case sRackNameMethod
            Case "Use Fixed Filename"
                sRackName = sFilename
            Case "Use Date and Time"
                sRackName = GetDate() & GetTime()
            Case "Use Rack Name"
                sRackName = sRackID
            Case "Use Rack Name with Date and Time"
                sRackName = sRackID & "-" & GetDate() & GetTime()
            Case "Use Fixed Filename with Date and Time"
                sRackName = sFilename & "-" & GetDate() & GetTime()
            Case Else
                sRackName = "No FileName"
        End Select
        sXLFileName = sFileNamePrefix & sRackName
        ' Colons come from time formats such as 'HH:mm:ss'; removing them turns '14:30:05' into
        ' '143005'.
        sXLFileName = sXLFileName.Replace(":", String.Empty)
        ' The extension is added only when it is missing, so a fixed name that already ends in
        ' '.xls' is not doubled.
        If sXLFileName.EndsWith(".xls") = False Then
            sXLFileName &= ".xls"
        End If


        Dim sDir As String = sDirectory
        If sDir.EndsWith("\") = False Then
            sDir &= "\"
        End If

        sFilePath = sDir & sXLFileName

        ' blExists becomes True only when the file is present and is kept rather than deleted; it
        ' selects the add-sheet branch below.
        Dim exFI As IO.FileInfo = New IO.FileInfo(sFilePath)
        Dim blExists As Boolean = False
        Console.WriteLine("Creating XL File: " & sFilePath)
        If exFI.Exists Then
            ' Overwrite: the old workbook is deleted now so that a new one is written. If the
            ' delete fails, for example because the file is open elsewhere, the export stops with
            ' a message.
            If blOverwriteExisting Then
                Try
                    exFI.Delete()
                Catch exError As Exception
                    System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString() & " Error is: " & exError.ToString)
                    MessageBox.Show("Could not save to Excel file. The file may in use by another process.", "Excel Export", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End Try
            Else
                ' Keep: the file is copied to '.tmp', deleted and restored, so a file that cannot
                ' be deleted stops the export here, before any workbook work. An old '.tmp' is
                ' removed first because CopyTo without overwrite throws when the target exists.
                Try
                    Dim sFullName As String = exFI.FullName
                    Dim exTempFI As IO.FileInfo = New IO.FileInfo(sFullName & ".tmp")
                    If exTempFI.Exists Then
                        exTempFI.Delete()
                    End If
                    exFI.CopyTo(sFullName & ".tmp")
                    exFI.Delete()
                    exTempFI.CopyTo(sFullName)
                    exTempFI.Delete()
                    exTempFI = Nothing
                Catch exError As Exception
                    System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString() & " Error is: " & exError.ToString)
                    MessageBox.Show("Could not save to Excel file. The file may in use by another process.", "Excel Export", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End Try
                blExists = True
            End If

        End If
        exFI = Nothing

        GemBox.Spreadsheet.SpreadsheetInfo.SetLicense("YOUR-GEMBOX-LICENSE-KEY")

        ' Starts as an empty in-memory workbook and is loaded from disk only in the add-sheet
        ' case.
        Dim xlSpreadSheet As GemBox.Spreadsheet.ExcelFile = New GemBox.Spreadsheet.ExcelFile()
        Dim xlWorkSheet As GemBox.Spreadsheet.ExcelWorksheet = Nothing
        Try
            If blExists Then
                ' The file exists, overwrite is off and add-sheet is off, so nothing is written.
                If blAddSheetifExists = False Then
                    MessageBox.Show("Workbook exists and options to overwrite and add worksheet are false.  Export is not possible", "VisionMate Excel Export", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                Else
                    xlSpreadSheet.LoadXls(sFilePath)
                    ' Added under a placeholder name and renamed once a free name is found.
                    xlWorkSheet = xlSpreadSheet.Worksheets.Add("TempSheetName")

                    Dim blNewName As Boolean = False
                    Dim iIndex As Integer = 1
                    Dim sNewName As String = sRackName
                    ' Tries the rack name, then name1, name2 and so on until no sheet matches; the
                    ' placeholder sheet is compared too. Example: with sheets 'R7' and 'R71', the
                    ' name goes 'R7' to 'R71' to 'R72'. Because xlWorkSheet is the loop variable,
                    ' after a pass with no match it holds the last sheet enumerated, and the
                    ' rename applies to that sheet.
                    Do While blNewName = False
                        blNewName = True
                        For Each xlWorkSheet In xlSpreadSheet.Worksheets
                            If xlWorkSheet.Name = sNewName Then
                                sNewName = sRackName & iIndex.ToString
                                iIndex += 1
                                blNewName = False
                                Exit For
                            End If
                        Next
                    Loop
                    sRackName = sNewName
                    ' Length is converted to Boolean, so an empty name leaves the sheet called
                    ' 'TempSheetName'.
                    If sRackName.Length Then
                        xlWorkSheet.Name = sRackName
                    End If
                End If
            Else
                ' The sheet name gets the same colon removal as the file name.
                sRackName = sRackName.Replace(":", "")
                xlWorkSheet = xlSpreadSheet.Worksheets.Add(sRackName)
            End If

            Dim iRow As Integer = 0
            Dim iCol As Integer = 0
            ' StartRow is 1-based and GemBox cells are zero-based, so the layouts subtract 1 where
            ' the row must match the user's number; column 'A' gives 0.
            Dim iStartRow As Integer = CInt(sStartRow)
            Dim iStartCol As Integer = Asc(sStartCol.ToUpper) - Asc("A")
            ' These are upper bounds, not counts: an 8-by-12 array gives iRows 7 and iCols 11, and
            ' every loop runs from 0 to the bound inclusive.
            Dim iRows As Integer = sRackData.GetUpperBound(0)
            Dim iCols As Integer = sRackData.GetUpperBound(1)

            '------ New rack layout option 
            If sDataLayout = "Rack Layout" Then

                If blSendRackName Then

                    ' SpecifiedRow is 1-based, hence the -1; the column letter is mapped the same
                    ' way as StartCol.
                    xlWorkSheet.Cells(CDbl(sSpecifiedRow) - 1, Asc(sSpecifiedCol.ToUpper) - Asc("A")).Value = sRackID
                End If


                For iRow = 0 To iRows
                    For iCol = 0 To iCols

                        ' Columns are mirrored: sheet column iCol takes data column iCols - iCol,
                        ' so with iCols 11 the first written column holds data column 11. The '@'
                        ' text format keeps each code exactly as written.
                        xlWorkSheet.Cells(iRow + iStartRow - 1, iCol + iStartCol).Value = sRackData(iRow, iCols - iCol)
                        xlWorkSheet.Cells(iRow + iStartRow - 1, iCol + iStartCol).Style.NumberFormat = "@"

                        '--------- Alter font color on 'No Tube' and 'No Read' results --------
                        If sRackData(iRow, iCols - iCol) = sNoTubeText Then
                            xlWorkSheet.Cells(iRow + iStartRow - 1, iCol + iStartCol).Style.Font.Color = Color.Red
                        ElseIf sRackData(iRow, iCols - iCol) = sNoReadText Then
                            xlWorkSheet.Cells(iRow + iStartRow - 1, iCol + iStartCol).Style.Font.Color = Color.Orange
                        Else
                            xlWorkSheet.Cells(iRow + iStartRow - 1, iCol + iStartCol).Style.Font.Color = Color.Black
                        End If
                    Next
                Next

                '------ New rack layout option 
            ElseIf sDataLayout = "Formatted Rack Layout" Then

                If blSendRackName Then

                    xlWorkSheet.Cells(CDbl(sSpecifiedRow) - 1, Asc(sSpecifiedCol.ToUpper) - Asc("A")).Value = sRackID
                End If


                Dim xlStyle As GemBox.Spreadsheet.CellStyle = New GemBox.Spreadsheet.CellStyle
                ' Row labels 'A', 'B', ... run down the StartCol column, one per data column,
                ' starting one row below the header row.
                For iCol = 0 To iCols
                    xlWorkSheet.Cells(iCol + iStartRow, iStartCol).Value = Chr(iCol + Asc("A")).ToString()
                    xlWorkSheet.Cells(iCol + iStartRow, iStartCol).Style.Font.Color = Color.Blue
                    xlWorkSheet.Cells(iCol + iStartRow, iStartCol).Style.Font.Weight = 700
                Next

                ' Number labels 1 to iRows + 1 run across the header row (zero-based StartRow -
                ' 1), starting one column to the right of StartCol.
                For iRow = 0 To iRows
                    xlWorkSheet.Cells(iStartRow - 1, iRow + iStartCol + 1).Value = iRow + 1
                    xlWorkSheet.Cells(CDbl(StartRow) - 1, iRow + iStartCol + 1).Style.Font.Color = Color.Blue
                    xlWorkSheet.Cells(CDbl(StartRow) - 1, iRow + iStartCol + 1).Style.Font.Weight = 700
                Next


                ' The data is transposed to match the labels: array row iRow goes to sheet column
                ' iRow + iStartCol + 1, and mirrored column iCols - iCol goes to sheet row iCol +
                ' iStartRow. With the defaults, sRackData(0, iCols) lands in cell (1, 1), under
                ' label '1' and beside label 'A'.
                For iRow = 0 To iRows
                    For iCol = 0 To iCols
                        Dim sNF As String = GetCellStyle(sRackData(iRow, iCols - iCol))
                        '------- If a number format was produced then apply it to the cell ---------
                        If sNF IsNot Nothing Then
                            ' The new style replaces the cell's whole style, so it is set before
                            ' the value and the font colour below, which keeps the colour that is
                            ' added afterwards.
                            Dim xlNewStyle As GemBox.Spreadsheet.CellStyle = New GemBox.Spreadsheet.CellStyle
                            xlNewStyle.NumberFormat = sNF
                            xlWorkSheet.Cells(iCol + iStartRow, iRow + iStartCol + 1).Style = xlNewStyle
                            xlNewStyle = Nothing
                        End If

                        xlWorkSheet.Cells(iCol + iStartRow, iRow + iStartCol + 1).Value = sRackData(iRow, iCols - iCol)

                        '--------- Alter font color on 'No Tube' and 'No Read' results --------
                        If sRackData(iRow, iCols - iCol) = sNoTubeText Then
                            xlWorkSheet.Cells(iCol + iStartRow, iRow + iStartCol + 1).Style.Font.Color = Color.Red
                        ElseIf sRackData(iRow, iCols - iCol) = sNoReadText Then
                            xlWorkSheet.Cells(iCol + iStartRow, iRow + iStartCol + 1).Style.Font.Color = Color.Orange
                        Else
                            xlWorkSheet.Cells(iCol + iStartRow, iRow + iStartCol + 1).Style.Font.Color = Color.Black
                        End If
                    Next
                Next

            ElseIf sDataLayout = "Column Layout" Then
                ' One record per sheet row, starting at zero-based StartRow - 1. The code goes in
                ' StartCol, and the optional fields fill the columns to its right in a fixed
                ' order: location, date, time, rack ID, user.
                Dim iRowIndex As Integer = iStartRow - 1
                Dim iInnerCol As Integer = 1

                '------ Enter the rack name into the specified cell -------
                If blSendRackName Then
                    xlWorkSheet.Cells(CDbl(sSpecifiedRow) - 1, Asc(sSpecifiedCol.ToUpper) - Asc("A")).Value = sRackID
                End If

                '--------- Now set heading and file additional data columns
                '--------- Set output position and add heading in necessary
                For iRow = 0 To iRows
                    ' Records are produced array row by array row, and within a row over the
                    ' mirrored columns.
                    For iCol = 0 To iCols
                        Dim sNF As String = GetCellStyle(sRackData(iRow, iCols - iCol))
                        '------- If a number format was produced then apply it to the cell ---------
                        If sNF IsNot Nothing Then
                            Dim xlNewStyle As GemBox.Spreadsheet.CellStyle = New GemBox.Spreadsheet.CellStyle
                            xlNewStyle.NumberFormat = sNF
                            xlWorkSheet.Cells(iRowIndex, iStartCol).Style = xlNewStyle
                            xlNewStyle = Nothing
                        End If
                        xlWorkSheet.Cells(iRowIndex, iStartCol).Value = sRackData(iRow, iCols - iCol)

                        '--------- Alter font color on 'No Tube' and 'No Read' results --------
                        If sRackData(iRow, iCols - iCol) = sNoTubeText Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol).Style.Font.Color = Color.Red
                        ElseIf sRackData(iRow, iCols - iCol) = sNoReadText Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol).Style.Font.Color = Color.Orange
                        Else
                            xlWorkSheet.Cells(iRowIndex, iStartCol).Style.Font.Color = Color.Black
                        End If

                        '------ Check to see if locations are required --------
                        If blSendLocations Then
                            ' The location is built from the loop counters, with the letter from
                            ' iCol and the number from iRow: iCol 2 with iRow 4 gives 'C5'.
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = Chr(iCol + Asc("A")) & (iRow + 1).ToString
                            iInnerCol += 1
                        End If

                        '------ Check to see if date is required --------
                        If blAddDate Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = GetDate()
                            iInnerCol += 1
                        End If
                        '------- Check to see if time is required -------
                        If blAddTime Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = GetTime()
                            iInnerCol += 1
                        End If
                        '------- Check to see if the rack name is sent ------
                        If blSendRackNameLine Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = sRackID
                            iInnerCol += 1
                        End If

                        If blAddUser Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = sUserName
                            iInnerCol += 1
                        End If

                        ' The next record goes one row down, and iInnerCol resets so its extra
                        ' fields start again just to the right of the code.
                        iRowIndex += 1
                        iInnerCol = 1
                    Next
                Next
            Else
                ' Used for 'Row Layout' and any unrecognised DataLayout. The record format is the
                ' same as Column Layout, but the outer loop walks the columns, so records are
                ' written column by column.
                Dim iRowIndex As Integer = iStartRow - 1
                Dim iInnerCol As Integer = 1

                '------ Enter the rack name into the specified cell -------
                If blSendRackName Then
                    xlWorkSheet.Cells(CDbl(sSpecifiedRow) - 1, Asc(sSpecifiedCol.ToUpper) - Asc("A")).Value = sRackID
                End If

                '--------- Now set heading and file additional data columns
                '--------- Set output position and add heading in necessary
                For iCol = 0 To iCols
                    For iRow = 0 To iRows

                        Dim sNF As String = GetCellStyle(sRackData(iRow, iCols - iCol))
                        '------- If a number format was produced then apply it to the cell ---------
                        If sNF IsNot Nothing Then
                            Dim xlNewStyle As GemBox.Spreadsheet.CellStyle = New GemBox.Spreadsheet.CellStyle
                            xlNewStyle.NumberFormat = sNF
                            xlWorkSheet.Cells(iRowIndex, iStartCol).Style = xlNewStyle
                            xlNewStyle = Nothing
                        End If

                        xlWorkSheet.Cells(iRowIndex, iStartCol).Value = sRackData(iRow, iCols - iCol)

                        '--------- Alter font color on 'No Tube' and 'No Read' results --------
                        If sRackData(iRow, iCols - iCol) = sNoTubeText Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol).Style.Font.Color = Color.Red
                        ElseIf sRackData(iRow, iCols - iCol) = sNoReadText Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol).Style.Font.Color = Color.Orange
                        Else
                            xlWorkSheet.Cells(iRowIndex, iStartCol).Style.Font.Color = Color.Black
                        End If

                        '------ Check to see if locations are required --------
                        If blSendLocations Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = Chr(iCol + Asc("A")) & (iRow + 1).ToString
                            iInnerCol += 1
                        End If

                        '------ Check to see if date is required --------
                        If blAddDate Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = GetDate()
                            iInnerCol += 1
                        End If
                        '------- Check to see if time is required -------
                        If blAddTime Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = GetTime()
                            iInnerCol += 1
                        End If
                        '------- Check to see if the rack name is sent ------
                        If blSendRackNameLine Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = sRackID
                            iInnerCol += 1
                        End If

                        If blAddUser Then
                            xlWorkSheet.Cells(iRowIndex, iStartCol + iInnerCol).Value = sUserName
                            iInnerCol += 1
                        End If

                        iRowIndex += 1
                        iInnerCol = 1
                    Next
                Next
            End If

            ' Writes the workbook in .xls format to the built path, replacing the file that was
            ' loaded in the add-sheet case.
            xlSpreadSheet.SaveXls(sFilePath)


        Catch exError As Exception
            ' Any failure inside the Try, such as RackData never being set or a StartRow that is
            ' not a number, is traced and shown and does not reach the caller.
            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString() & " Error is: " & exError.ToString)
            MessageBox.Show("Could not save to Excel file: " & exError.Message, "Excel Export", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        If Not (xlSpreadSheet Is Nothing) Then
            xlSpreadSheet = Nothing
        End If
        If Not (xlWorkSheet Is Nothing) Then
            xlWorkSheet = Nothing
        End If

        System.GC.Collect()
        System.GC.Collect()

    End Sub

    ''' <summary>
    ''' Builds a number-format pattern from a code: leading '0' characters stay '0', and every
    ''' character from the first non-'0' onward becomes '#'. Example: '00120' gives '00###', 'A01'
    ''' gives '###', and '' gives '', which callers still apply. A Nothing code throws in the loop,
    ''' so the function returns Nothing and no style is set.
    ''' </summary>
    Private Function GetCellStyle(ByVal sCode As String) As String
        Try
            Dim sStyle As String = String.Empty
            Dim blFoundNotZero As Boolean = False
            For Each cCH As Char In sCode
                If cCH = "0" And blFoundNotZero = False Then
                    sStyle &= "0"
                Else
                    sStyle &= "#"
                    blFoundNotZero = True
                End If
            Next

            Return sStyle

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Calls Marshal.ReleaseComObject until the count it returns reaches 0, then clears the
    ''' caller's variable through ByRef even when a release throws.
    ''' </summary>
    Private Sub ReleaseComObject(ByRef Reference As Object)
        Try
            Do While System.Runtime.InteropServices.Marshal.ReleaseComObject(Reference) > 0
            Loop
        Catch ex As System.Exception
            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString() & " Error is: " & ex.ToString)
        Finally
            Reference = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returning True makes the property grid show a drop-down for each property whose
    ''' TypeConverter is this class.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        ' The list is chosen by the property's name, so the context must carry a
        ' PropertyDescriptor. The base GetStandardValuesExclusive is not overridden, so typed
        ' values outside the list are still accepted.
        Dim sName As String = context.PropertyDescriptor.Name
        Dim sList() As String
        Select Case sName
            ' These strings must stay the same as the layout comparisons in SendRack.
            Case "DataLayout"
                ReDim sList(3)
                sList(0) = "Rack Layout"
                sList(1) = "Column Layout"
                sList(2) = "Row Layout"
                sList(3) = "Formatted Rack Layout"
                Return New StandardValuesCollection(sList)
            Case "DateFormat"
                ' Each entry is a .NET custom date format that is passed straight to Now.ToString.
                ReDim sList(9)
                sList(0) = "yyyyMMdd"
                sList(1) = "yyMMdd"
                sList(2) = "ddMMyyyy"
                sList(3) = "ddMMyy"
                sList(4) = "yyMMMdd"
                sList(5) = "ddMMMyy"
                sList(6) = "yyMMMMdd"
                sList(7) = "ddMMMMyy"
                sList(8) = "yyyyMMMMdd"
                sList(9) = "ddMMMMyyyy"

                Return New StandardValuesCollection(sList)
            Case "TimeFormat"
                ReDim sList(7)
                sList(0) = "HHmmss"
                sList(1) = "ssmmHH"
                sList(2) = "HH:mm:ss"
                sList(3) = "ss:mm:HH"
                sList(4) = "hhmmsstt"
                sList(5) = "ssmmhhtt"
                sList(6) = "hh:mm:ss tt"
                sList(7) = "ss:mm:hh tt"
                Return New StandardValuesCollection(sList)
            Case "FileNameMethod"
                ' Must match SendRack's Select Case on sRackNameMethod word for word.
                ReDim sList(4)
                sList(0) = "Use Fixed Filename"
                sList(1) = "Use Date and Time"
                sList(2) = "Use Rack Name"
                sList(3) = "Use Rack Name with Date and Time"
                sList(4) = "Use Fixed Filename with Date and Time"
                Return New StandardValuesCollection(sList)
            Case "StartCol"
                ' Single letters only, matching SendRack's conversion of just the first character.
                ReDim sList(25)
                sList(0) = "A"
                sList(1) = "B"
                sList(2) = "C"
                sList(3) = "D"
                sList(4) = "E"
                sList(5) = "F"
                sList(6) = "G"
                sList(7) = "H"
                sList(8) = "I"
                sList(9) = "J"
                sList(10) = "K"
                sList(11) = "L"
                sList(12) = "M"
                sList(13) = "N"
                sList(14) = "O"
                sList(15) = "P"
                sList(16) = "Q"
                sList(17) = "R"
                sList(18) = "S"
                sList(19) = "T"
                sList(20) = "U"
                sList(21) = "V"
                sList(22) = "W"
                sList(23) = "X"
                sList(24) = "Y"
                sList(25) = "Z"
                Return New StandardValuesCollection(sList)
            Case "StartRow"
                ' These are only suggestions; SendRack accepts any row text that CInt can parse.
                ReDim sList(14)
                sList(0) = "1"
                sList(1) = "2"
                sList(2) = "3"
                sList(3) = "4"
                sList(4) = "5"
                sList(5) = "6"
                sList(6) = "7"
                sList(7) = "8"
                sList(8) = "9"
                sList(9) = "10"
                sList(10) = "11"
                sList(11) = "12"
                sList(12) = "13"
                sList(13) = "14"
                sList(14) = "15"
                Return New StandardValuesCollection(sList)
            Case "SpecifiedCol"
                ReDim sList(25)
                sList(0) = "A"
                sList(1) = "B"
                sList(2) = "C"
                sList(3) = "D"
                sList(4) = "E"
                sList(5) = "F"
                sList(6) = "G"
                sList(7) = "H"
                sList(8) = "I"
                sList(9) = "J"
                sList(10) = "K"
                sList(11) = "L"
                sList(12) = "M"
                sList(13) = "N"
                sList(14) = "O"
                sList(15) = "P"
                sList(16) = "Q"
                sList(17) = "R"
                sList(18) = "S"
                sList(19) = "T"
                sList(20) = "U"
                sList(21) = "V"
                sList(22) = "W"
                sList(23) = "X"
                sList(24) = "Y"
                sList(25) = "Z"
                Return New StandardValuesCollection(sList)
            Case "SpecifiedRow"
                ReDim sList(14)
                sList(0) = "1"
                sList(1) = "2"
                sList(2) = "3"
                sList(3) = "4"
                sList(4) = "5"
                sList(5) = "6"
                sList(6) = "7"
                sList(7) = "8"
                sList(8) = "9"
                sList(9) = "10"
                sList(10) = "11"
                sList(11) = "12"
                sList(12) = "13"
                sList(13) = "14"
                sList(14) = "15"
                Return New StandardValuesCollection(sList)
            Case Else
                ' Any other property that uses this converter gets two 'NULL' placeholder entries.
                ReDim sList(1)
                sList(0) = "NULL"
                sList(1) = "NULL"
                Return New StandardValuesCollection(sList)
        End Select
    End Function

End Class
