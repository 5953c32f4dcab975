''' <summary>
''' Holds the export settings for one rack of scanned codes and writes them to a delimited text
''' file. It is also the string converter that gives the property grid its drop-down choices for
''' several of those settings. The settings are edited through the attributed properties; the caller
''' then sets RackID and RackData and calls SendRack. SendRack chooses the file name from
''' FileNameMethod, deletes any file already at that path, optionally writes a rack-name header, and
''' writes one line per array cell with the date, time, location and rack name fields as configured.
''' SendRack's Select Case tests compare against the exact strings that GetStandardValues offers.
''' </summary>
Public Class cCSV
    Inherits System.ComponentModel.StringConverter
    ''' <summary>
    ''' Must equal one of the five names GetStandardValues offers for FileNameMethod; any other text
    ''' makes SendRack name the file No FileName.
    ''' </summary>
    Private sRackNameMethod As String = "Use Rack Name"
    Private sDirectory As String = "C:\VisionMate Results"
    Private sFilename As String = "Brimerel Rack"
    Private sExtension As String = ".csv"
    ''' <summary>
    ''' Scan results read by SendRack as (ic, ir): the first index becomes the number part of each
    ''' location and the second the letter, read from its upper end downward. Until RackData is set
    ''' this is Nothing, and SendRack then throws on GetUpperBound after any header line, which its
    ''' outer Catch reports.
    ''' </summary>
    Private sRackData(,) As String = Nothing
    Private blSendLocations As Boolean = True
    Private sDateFormat As String = "ddMMyyyy"
    Private sTimeFormat As String = "HH:mm:ss"
    Private blAddDate As Boolean = False
    Private blAddTime As Boolean = False
    ''' <summary>
    ''' Holds the full drop-down text such as ", (Comma)"; SendRack uses only its first character,
    ''' so an empty value makes SendRack's Substring call throw.
    ''' </summary>
    Private sDelimiter As String = ", (Comma)"
    ''' <summary>
    ''' Only the exact text Row selects row order in SendRack; every other value, including an empty
    ''' one, gives column order.
    ''' </summary>
    Private sOrderByColumn As String = "Column"
    Private blLineEnd As Boolean = False
    Private blSendRackName As Boolean = True
    Private blSendRackNameLine As Boolean = False
    Private sFileNamePrefix As String = String.Empty
    ''' <summary>
    ''' Set only through RackID; SendRack uses it for the file name under the rack-name methods, for
    ''' the Rack header line and for the per-line rack name field.
    ''' </summary>
    Private sRackID As String = String.Empty
    Private blAddUser As Boolean = False
    Private sUserName As String = String.Empty
    Private sDataPrefix As String = String.Empty

    ''' <summary>
    ''' Converted form of sDataPrefix that SendRack actually writes; it stays in step only because
    ''' the DataPrefix setter updates both.
    ''' </summary>
    Private _TempPrefix As String = String.Empty
    Public ReadOnly Property TempPrefix() As String
        Get
            Return _TempPrefix
        End Get
    End Property

    <System.ComponentModel.Category("Data Format"), _
        System.ComponentModel.Description("Optional prefix characters to write to the start of each " & _
                                          "data field.  Use square brackets to enclose control " & _
                                          "characters e.g. [9] for Tab"), _
        System.ComponentModel.DisplayName("Data Prefix Character")> _
    Public Property DataPrefix() As String
        Get
            Return sDataPrefix
        End Get
        Set(ByVal value As String)
            sDataPrefix = value
            ' Converting once here lets SendRack write the result before every field without
            ' recomputing it; assigning sDataPrefix any other way would leave this value stale.
            _TempPrefix = GetPrefix(value)
        End Set
    End Property

    ''' <summary>
    ''' The TypeConverter attribute routes the grid's drop-down to GetStandardValues, which matches
    ''' on the property name FileNameMethod, so renaming this property loses its list.
    ''' </summary>
    <System.ComponentModel.Description("Options to name the file.  Can be a fixed file name; can be " & _
                                       "named using the date and time, or can be the same as the rack " & _
                                       "id"), _
        System.ComponentModel.Category("File Format"), _
        System.ComponentModel.TypeConverter(GetType(cCSV)), _
        System.ComponentModel.DisplayName("File Naming Method")> _
    Public Property FileNameMethod() As String
        Get
            Return sRackNameMethod
        End Get
        Set(ByVal value As String)
            sRackNameMethod = value
        End Set
    End Property

    ''' <summary>
    ''' SendRack appends this only when the name does not already end with it, and the test is
    ''' case-sensitive, so a name ending in .CSV with .csv set becomes name.CSV.csv.
    ''' </summary>
    <System.ComponentModel.DisplayName("Filename Extension"), _
        System.ComponentModel.Category("File Format"), _
        System.ComponentModel.Description("Filename extension"), _
        System.ComponentModel.TypeConverter(GetType(cCSV))> _
    Public Property Extension() As String
        Get
            Dim sString As String
            sString = sExtension
            Return sString
        End Get
        Set(ByVal value As String)
            sExtension = value
        End Set
    End Property

    ''' <summary>
    ''' FolderNameEditor gives a folder-browse button in the grid; SendRack creates the folder when
    ''' it is missing and adds a trailing backslash when needed.
    ''' </summary>
    <System.ComponentModel.Description("Directory in which to store the data file"), _
        System.ComponentModel.Category("File Format"), _
        System.ComponentModel.Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), _
                                     GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Directory() As String
        Get
            Dim sString As String
            sString = sDirectory
            Return sString
        End Get
        Set(ByVal value As String)
            sDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' The DefaultValue matches the field's initial value, so the grid treats Column as unchanged
    ''' and its Reset restores it.
    ''' </summary>
    <System.ComponentModel.DefaultValue("Column"), _
        System.ComponentModel.TypeConverter(GetType(cCSV)), _
        System.ComponentModel.Description("Option to order results by column or by row."), _
        System.ComponentModel.DisplayName("Order results by"), _
        System.ComponentModel.Category("Data Format")> _
    Public Property ResultsOrder() As String
        Get
            Return sOrderByColumn
        End Get
        Set(ByVal value As String)
            sOrderByColumn = value
        End Set
    End Property

    ''' <summary>
    ''' Placed directly before the generated name with no separator, e.g. prefix P and rack R7 give
    ''' PR7 followed by the extension.
    ''' </summary>
    <System.ComponentModel.DisplayName("Filename Prefix"), _
        System.ComponentModel.Description("The text with which to prefix the filename."), _
        System.ComponentModel.Category("File Format")> _
    Public Property FileNamePrefix() As String
        Get
            Return sFileNamePrefix
        End Get
        Set(ByVal value As String)
            sFileNamePrefix = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; the value is read back only inside SendRack.
    ''' </summary>
    Public WriteOnly Property RackID() As String
        Set(ByVal value As String)
            sRackID = value
        End Set
    End Property

    ''' <summary>
    ''' Used only by the two Fixed Filename methods; with date and time added, a dash separates this
    ''' name from the date and time text.
    ''' </summary>
    <System.ComponentModel.Category("File Format"), _
        System.ComponentModel.Description("The fixed file name to use if the file is named using the " & _
                                          "'Fixed File Name' option."), _
        System.ComponentModel.DisplayName("Fixed File Name")> _
    Public Property Filename() As String
        Get
            Dim sString As String
            sString = sFilename
            Return sString
        End Get
        Set(ByVal value As String)
            sFilename = value
        End Set
    End Property

    ''' <summary>
    ''' The array reference is kept, not copied, so changes the caller makes to the array before
    ''' SendRack show up in the export.
    ''' </summary>
    Public WriteOnly Property RackData() As String(,)
        Set(ByVal value As String(,))
            sRackData = value
        End Set
    End Property

    ''' <summary>
    ''' When True each line gains a location such as A01, built from the cell's two indices in
    ''' SendRack.
    ''' </summary>
    <System.ComponentModel.Description("Option to export the rack locations for each code"), _
        System.ComponentModel.DisplayName("Export Tube Rack Location to each line"), _
         System.ComponentModel.Category("Data Export")> _
    Public Property SendLocations() As Boolean
        Get
            Return blSendLocations
        End Get
        Set(ByVal value As Boolean)
            blSendLocations = value
        End Set
    End Property

    ''' <summary>
    ''' Passed straight to DateTime.ToString as a custom format; the drop-down list is not enforced,
    ''' so a typed format is used as it stands.
    ''' </summary>
    <System.ComponentModel.Category("Data Format"), _
        System.ComponentModel.DisplayName("Date format"), _
        System.ComponentModel.Description("Presentation style for the date information  " & _
                                          "(y = year; M = month; d = day; MMM = month abbreviation; " & _
                                          "MMMM = month full name)"), _
        System.ComponentModel.TypeConverter(GetType(cCSV))> _
    Public Property DateFormat() As String
        Get
            Dim sString As String
            sString = sDateFormat
            Return sString
        End Get
        Set(ByVal value As String)
            sDateFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Colons produced by this format are removed from file names in SendRack but kept in data
    ''' lines.
    ''' </summary>
    <System.ComponentModel.DisplayName("Time Format"), _
        System.ComponentModel.TypeConverter(GetType(cCSV)), _
        System.ComponentModel.Category("Data Format"), _
        System.ComponentModel.Description("Presentation style for the time information " & _
                                          "(h = hour; m = minute; s = second; t = PM/AM)")> _
    Public Property TimeFormat() As String
        Get
            Dim sString As String
            sString = sTimeFormat
            Return sString
        End Get

        Set(ByVal value As String)
            sTimeFormat = value
        End Set
    End Property

    <System.ComponentModel.Category("Data Export"), _
        System.ComponentModel.DisplayName("Export Date to each line"), _
        System.ComponentModel.Description("Option to export the date to each data record")> _
    Public Property AddDate() As Boolean
        Get
            Return blAddDate
        End Get
        Set(ByVal value As Boolean)
            blAddDate = value
        End Set
    End Property

    ''' <summary>
    ''' Each line reads the clock again, so lines written across a second boundary can show
    ''' different times.
    ''' </summary>
    <System.ComponentModel.Category("Data Export"), _
        System.ComponentModel.DisplayName("Export Time to each line"), _
        System.ComponentModel.Description("Option to export the time to each data record")> _
    Public Property AddTime() As Boolean
        Get
            Return blAddTime
        End Get
        Set(ByVal value As Boolean)
            blAddTime = value
        End Set
    End Property

    <System.ComponentModel.TypeConverter(GetType(cCSV)), _
        System.ComponentModel.Description("Delimiter character to seperate the data fields"), _
        System.ComponentModel.DisplayName("Delimiter Character"), _
        System.ComponentModel.Category("Data Format")> _
    Public Property Delimiter() As String
        Get
            Dim sString As String
            sString = sDelimiter
            Return sString
        End Get
        Set(ByVal value As String)
            sDelimiter = value
        End Set
    End Property

    ''' <summary>
    ''' Applies to the Rack header line as well as to every data line.
    ''' </summary>
    <System.ComponentModel.DisplayName("Use Delimiter Character at line end"), _
        System.ComponentModel.Category("Data Format"), _
        System.ComponentModel.Description("Option to include the delimiter character at the end of " & _
                                          "each data line")> _
    Public Property LineEnd() As Boolean
        Get
            Return blLineEnd
        End Get
        Set(ByVal value As Boolean)
            blLineEnd = value
        End Set
    End Property


    ''' <summary>
    ''' The header holds the rack id, not the generated file name, so it reads Rack: followed by the
    ''' last RackID value even when the file is named by date.
    ''' </summary>
    <System.ComponentModel.Category("Data Export"), _
        System.ComponentModel.Description("Option to export the rack name at the top of the data file"), _
        System.ComponentModel.DisplayName("Export Rack Name to top of file")> _
    Public Property SendRackName() As Boolean
        Get
            Return blSendRackName
        End Get
        Set(ByVal value As Boolean)
            blSendRackName = value
        End Set
    End Property

    ''' <summary>
    ''' This field is placed after the location and before the scan value.
    ''' </summary>
    <System.ComponentModel.Description("Option to export the rack name to each line in the data file"), _
        System.ComponentModel.DisplayName("Export Rack Name to each line"), _
        System.ComponentModel.Category("Data Export")> _
    Public Property SendRackNameLine() As Boolean
        Get
            Return blSendRackNameLine
        End Get
        Set(ByVal value As Boolean)
            blSendRackNameLine = value
        End Set
    End Property

    ''' <summary>
    ''' Both helpers read Now on every call, so the date and time on one line can come from
    ''' different instants.
    ''' </summary>
    Private Function GetDate() As String
        Return Now.ToString(sDateFormat)
    End Function

    Private Function GetTime() As String
        Return Now.ToString(sTimeFormat)
    End Function

    ''' <summary>
    ''' Writes the whole file in one pass and reports any failure through the trace log and a
    ''' message box rather than to the caller.
    ''' </summary>
    Public Sub SendRack()
        Dim sDataLine As String
        Dim blPrefix As Boolean
        Dim sfile2 As System.IO.StreamWriter = Nothing
        Try
            Dim diInfo As New System.IO.DirectoryInfo(sDirectory)
            ' Create also builds any missing parent folders, so a deep path needs no earlier
            ' setup.
            If diInfo.Exists = False Then diInfo.Create()

            ' Takes the first character of the display text, e.g. "; (Semi-Colon)" gives a
            ' semicolon and "  (Space)" gives a space.
            Dim sDelim As String = sDelimiter.Substring(0, 1)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Use the rack name parameter to set the file name correctly
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim sFile As String
            Dim sSaveLocation As String

            ' This local shadows the field of the same name; Me.sRackID in this method still means
            ' the field.
            Dim sRackID As String
            Select Case sRackNameMethod
                Case "Use Fixed Filename"
                    sRackID = Me.sFilename
                Case "Use Date and Time"
                    ' Date and time are joined with no separator, e.g. ddMMyyyy and HH:mm:ss give
                    ' eight date digits followed by the time, whose colons are stripped a few
                    ' lines later.
                    sRackID = Me.GetDate & Me.GetTime
                Case "Use Rack Name"
                    sRackID = Me.sRackID
                Case "Use Rack Name with Date and Time"
                    sRackID = Me.sRackID & "-" & Me.GetDate & Me.GetTime
                Case "Use Fixed Filename with Date and Time"
                    sRackID = Me.sFilename & "-" & Me.GetDate & Me.GetTime
                Case Else
                    sRackID = "No FileName"
            End Select

            sFile = Me.sFileNamePrefix & sRackID
            ' Colons are not allowed in Windows file names; this removes those from HH:mm:ss-style
            ' times and from any other part of the name.
            sFile = sFile.Replace(":", String.Empty)
            ' Skipping the append when the name already ends with the extension keeps a fixed name
            ' typed with its extension from getting it twice.
            If sFile.EndsWith(Me.sExtension) = False Then
                sFile &= Me.sExtension
            End If

            ' check the directory string 
            sSaveLocation = sDirectory
            If sSaveLocation.EndsWith("\") = False Then
                sSaveLocation &= "\"
            End If
            sSaveLocation &= sFile

            ' Deleting first and stopping on failure means a locked or read-only old file is left
            ' in place and nothing new is written.
            Dim finfo As New System.IO.FileInfo(sSaveLocation)
            Try
                If finfo.Exists = True Then
                    finfo.Delete()
                End If
                finfo = Nothing
            Catch ex As Exception
                Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & _
                                 " Error is: " & ex.ToString)
                MessageBox.Show(ex.Message)
                ' Exit Sub runs before the writer is opened, so there is nothing to close on this
                ' path.
                Exit Sub
            End Try
            blPrefix = False
            ' The test uses the raw prefix text, while the text actually written is the converted
            ' _TempPrefix.
            If sDataPrefix.Length > 0 Then
                blPrefix = True
            End If
            ' create the file object
            sfile2 = New System.IO.StreamWriter(sSaveLocation)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' if required, save the rack name to the top of the data file
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            sDataLine = String.Empty
            If blSendRackName = True Then
                sDataLine = "Rack: " & Me.sRackID
                ' If required: send the line termination character to the end of the line
                If blLineEnd = True Then sDataLine = sDataLine & sDelim
                ' The prefix goes in front of the whole header line, after any line-end delimiter
                ' has been added at the back.
                If blPrefix = True Then sDataLine = Me._TempPrefix & sDataLine
                sfile2.WriteLine(sDataLine)
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Get the results data, adding date, time, location, rack name & user as
            ' required
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim ic As Integer
            Dim ir As Integer
            Dim iUpperRow As Integer 'stores the upper bound for the rows array
            Dim iUpperCol As Integer  'stores the upper bound for the columns array

            ic = 0
            ir = 0
            ' GetUpperBound returns the last index, not the count, e.g. a 12 by 8 array gives 11
            ' and 7, and both loops below run inclusively to these bounds.
            iUpperRow = Me.sRackData.GetUpperBound(0)
            iUpperCol = Me.sRackData.GetUpperBound(1)

            ' Both branches build identical lines and differ only in loop nesting; with bounds 11
            ' and 7, Row puts ir outside, so A01 to A12 come before B01, while Column gives A01,
            ' B01 up to H01 before A02.
            If sOrderByColumn = "Row" Then
                For ir = 0 To iUpperCol
                    For ic = 0 To iUpperRow
                        ' Fields come in the order date, time, location, rack name, user, then the
                        ' scan value; each gets the prefix in front when one is set, and every
                        ' field but the value gets the delimiter after it.
                        sDataLine = String.Empty
                        If blAddDate = True Then
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & Me.GetDate & sDelim
                        End If
                        If blAddTime = True Then
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & Me.GetTime & sDelim
                        End If
                        If Me.blSendLocations = True Then
                            Dim sLocation As String
                            ' Chr(65) is A, so ir 0 to 7 gives A to H; e.g. ir 1 with ic 11 gives
                            ' B12, and ic 0 gives A01 once the zero below is added.
                            sLocation = Chr(ir + 65)
                            ' add leading zero if required
                            If ic < 9 Then sLocation &= "0"
                            ' add the rest of the location
                            sLocation &= (ic + 1).ToString
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & sLocation & sDelim
                        End If
                        If blSendRackNameLine Then
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & Me.sRackID & sDelim
                        End If
                        If blAddUser = True Then
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & Me.sUserName & sDelim
                        End If
                        If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                        ' The second index is read from the top down, so letter A (ir 0) takes the
                        ' last entry of that dimension, e.g. with upper bound 7, ir 0 reads
                        ' sRackData(ic, 7).
                        sDataLine = sDataLine & Me.sRackData(ic, iUpperCol - ir)
                        ' if required add the delimiter to the end of the line
                        If blLineEnd = True Then sDataLine = sDataLine & sDelim
                        ' save the data line to the csv file
                        sfile2.WriteLine(sDataLine)
                    Next
                Next
            Else
                ' Column order: ic is outer, so each number runs through every letter before the
                ' next number starts.
                For ic = 0 To iUpperRow
                    For ir = 0 To iUpperCol
                        ' This branch builds its lines exactly as the Row branch does, so any
                        ' change to the field layout must be made in both.
                        sDataLine = String.Empty
                        If blAddDate = True Then
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & Me.GetDate & sDelim
                        End If
                        If blAddTime = True Then
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & Me.GetTime & sDelim
                        End If
                        If Me.blSendLocations = True Then
                            Dim sLocation As String
                            sLocation = Chr(ir + 65)
                            ' add leading zero if required
                            If ic < 9 Then sLocation &= "0"
                            ' add the rest of the location
                            sLocation &= (ic + 1).ToString
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & sLocation & sDelim
                        End If
                        If blSendRackNameLine Then
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & Me.sRackID & sDelim
                        End If
                        If blAddUser = True Then
                            If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                            sDataLine = sDataLine & Me.sUserName & sDelim
                        End If
                        If blPrefix = True Then sDataLine = sDataLine & Me._TempPrefix
                        sDataLine = sDataLine & Me.sRackData(ic, iUpperCol - ir)
                        ' if required add the delimiter to the end of the line
                        If blLineEnd = True Then sDataLine = sDataLine & sDelim
                        ' save the data line to the csv file
                        sfile2.WriteLine(sDataLine)
                    Next
                Next
            End If
            ' close the file and tidy up
            sfile2.Close()
            sfile2 = Nothing
            GC.Collect()
            GC.Collect()
        Catch ex As Exception
            ' The file is let go and the user is told that the export failed.
            If sfile2 IsNot Nothing Then sfile2.Close()
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & _
                             " Error is: " & ex.ToString)
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returning True makes the grid show a drop-down for each property that names this class as
    ''' its TypeConverter; GetStandardValuesExclusive is not overridden, so typed values are still
    ''' accepted.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
    As Boolean
        Return True
    End Function 'GetStandardValuesSupported

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
    As System.ComponentModel.TypeConverter.StandardValuesCollection

        ' Keyed on the property's code name, not its display name; a property using this converter
        ' whose name is not listed gets two NULL entries.
        Select Case context.PropertyDescriptor.Name
            Case "Delimiter"
                Dim sValues(4) As String
                sValues(0) = ", (Comma)"
                sValues(1) = "; (Semi-Colon)"
                sValues(2) = "_ (Underscore)"
                sValues(3) = "- (Dash)"
                sValues(4) = "  (Space)"


                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sValues)
            Case "Extension"
                Dim sValues(2) As String
                sValues(0) = ".csv"
                sValues(1) = ".txt"
                sValues(2) = ".log"
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sValues)
            Case "DateFormat"
                Dim sValues(9) As String
                sValues(0) = "yyyyMMdd"
                sValues(1) = "yyMMdd"
                sValues(2) = "ddMMyyyy"
                sValues(3) = "ddMMyy"
                sValues(4) = "yyMMMdd"
                sValues(5) = "ddMMMyy"
                sValues(6) = "yyMMMMdd"
                sValues(7) = "ddMMMMyy"
                sValues(8) = "yyyyMMMMdd"
                sValues(9) = "ddMMMMyyyy"
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sValues)
            Case "TimeFormat"
                Dim sValues(7) As String
                sValues(0) = "HHmmss"
                sValues(1) = "ssmmHH"
                sValues(2) = "HH:mm:ss"
                sValues(3) = "ss:mm:HH"
                sValues(4) = "hhmmsstt"
                sValues(5) = "ssmmhhtt"
                sValues(6) = "hh:mm:ss tt"
                sValues(7) = "ss:mm:hh tt"
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sValues)
            Case "FileNameMethod"
                Dim sValues(4) As String
                sValues(0) = "Use Fixed Filename"
                sValues(1) = "Use Date and Time"
                sValues(2) = "Use Rack Name"
                sValues(3) = "Use Rack Name with Date and Time"
                sValues(4) = "Use Fixed Filename with Date and Time"
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sValues)
            Case "ResultsOrder"
                Dim sValues(1) As String
                sValues(0) = "Column"
                sValues(1) = "Row"
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sValues)
            Case Else
                Dim sValues(1) As String
                sValues(0) = "NULL"
                sValues(1) = "NULL"
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sValues)
        End Select
    End Function 'GetStandardValues
End Class
