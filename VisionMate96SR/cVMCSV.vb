' Writes one rack's two-dimensional scan results to a text file and exposes the output options as
' property-grid entries. The caller sets RackID and RackData and then calls SendRack. SendRack
' builds the file name from the rack ID and an optional timestamp, deletes any existing file of
' that name, writes the optional headers and then writes the data in one of three layouts. The
' class also serves as its own string converter, so the grid offers drop-down choices for
' ResultsOrder and Delimiter. Errors inside SendRack are traced and shown in a message box rather
' than rethrown.
Imports System
Imports System.IO
Imports VMControl
Imports Microsoft.VisualBasic
Imports System.Diagnostics
Imports System.ComponentModel
Public Class cVMCSV
    Inherits StringConverter
    Private sDirectory As String = "C:\VisionMate Results"
    Private sFilename As String = "Brimerel Rack"
    ''' <summary>
    ''' Has to be set through RackData before SendRack runs. The first index steps along each output
    ''' line, and the second index is read from its upper bound downwards.
    ''' </summary>
    Private sRackData(,) As String = Nothing
    Private sDateFormat As String = "yyyyMMdd"
    Private sTimeFormat As String = "HH:mm:ss"
    Private sOrderByColumn As String = "Row"
    Private sRackID As String = String.Empty
    Private blAddDateHeader As Boolean = True
    Private blAddRackNameHeader As Boolean = True
    ''' <summary>
    ''' Only the first character becomes the field separator, so "; (Semi-Colon)" writes ";" and "
    ''' (Space)" writes a single space.
    ''' </summary>
    Private sDelimiter As String = "; (Semi-Colon)"
    Private blAddDateToFilename As Boolean = True

    <Category("File Format")> _
    <EditorAttribute(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <Description("Directory in which to store the data file")> _
    Public Property Directory() As String
        Get
            Return sDirectory
        End Get
        Set(ByVal Value As String)
            sDirectory = Value
        End Set
    End Property

    <Category("Data Format")> _
    <TypeConverter(GetType(cVMCSV))> _
    <Description("Option to order results by column or by row.")> _
    <DisplayName("Order results by")> _
    <DefaultValue("Row")> _
    Public Property ResultsOrder() As String
        Get
            Return sOrderByColumn
        End Get
        Set(ByVal value As String)
            sOrderByColumn = value

        End Set
    End Property

    <Category("Data Format")> _
    <Description("Option to put the date and time of the trace to the top of the file")> _
    <DisplayName("Include Date at top of file")> _
    Public Property AddDateHeader() As Boolean
        Get
            Return blAddDateHeader
        End Get
        Set(ByVal Value As Boolean)
            blAddDateHeader = Value
        End Set
    End Property

    <DisplayName("Append Date and time to filename")> _
    <Description("Option to append the date and time to the end of the filename")> _
    <Category("Data Format")> _
    Public Property AddDateToFilename() As Boolean
        Get
            Return blAddDateToFilename
        End Get
        Set(ByVal value As Boolean)
            blAddDateToFilename = value
        End Set
    End Property

    <Description("Option to put the rack name at the top of the file")> _
    <Category("Data Format")> _
    <DisplayName("Include rack name at top of file")> _
    Public Property AddRackNameHeader() As Boolean
        Get
            Return blAddRackNameHeader
        End Get
        Set(ByVal Value As Boolean)
            blAddRackNameHeader = Value
        End Set
    End Property

    <Category("Data Format")> _
    <TypeConverter(GetType(cVMCSV))> _
    <Description("Delimiter character to seperate the data fields")> _
    <DisplayName("Delimiter Character")> _
    Public Property Delimiter() As String
        Get
            Return sDelimiter
        End Get
        Set(ByVal Value As String)
            sDelimiter = Value
        End Set
    End Property

    ''' <summary>
    ''' Serves as both the base of the file name and the text of the rack-name header.
    ''' </summary>
    Public WriteOnly Property RackID() As String
        Set(ByVal strValue As String)
            Me.sRackID = strValue
        End Set
    End Property

    Public WriteOnly Property RackData() As String(,)
        Set(ByVal sArray As String(,))
            sRackData = sArray
        End Set
    End Property

    Private Function GetDate() As String
        ' The header date is day, month and year separated by spaces.
        GetDate = Now.ToString("dd MM yyyy")
    End Function

    Private Function GetTime() As String
        ' A 12-hour clock with an AM/PM designator, so the header time alone does not need a
        ' 24-hour reading.
        GetTime = Now.ToString("hh:mm:ss tt")
    End Function


    Public Sub SendRack()
        Dim sw As StreamWriter = Nothing
        Try
            Dim sFullFilename As String
            Dim sDataline As String
            Dim sRackFilename As String
            ' Create also builds any missing parent folders, so a nested results path works on the
            ' first export.
            Dim di As New System.IO.DirectoryInfo(sDirectory)
            Dim fi As FileInfo
            If Not di.Exists Then
                di.Create()
            End If
            sRackFilename = Me.sRackID
            If blAddDateToFilename Then
                ' For example, RackID "R1" gives "R1 ddMMyyyy hhmmssAM.txt" with the current date
                ' and time filled in. There are no separators between the digits, and the AM/PM
                ' suffix tells morning apart from afternoon.
                sRackFilename = sRackFilename & " " & Now.ToString("ddMMyyyy") & " " & Now.ToString("hhmmsstt") & ".txt"
            Else
                sRackFilename += ".txt"
            End If
            ' Only the file-name part is stripped of colons, so the drive colon in sDirectory is
            ' kept.
            sRackFilename = sRackFilename.Replace(":", String.Empty)

            sFullFilename = sDirectory
            ' Makes sure exactly one backslash joins the directory and the file name, whether or
            ' not the setting ends with one.
            If Not sFullFilename.EndsWith("\") Then
                sFullFilename += "\"
            End If
            sFullFilename += sRackFilename

            fi = New FileInfo(sFullFilename)

            ' If the old file cannot be deleted, the export stops here and no new file is written.
            Try
                If fi.Exists Then
                    fi.Delete()
                End If
                fi = Nothing
            Catch ex As Exception
                Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
                MessageBox.Show(ex.Message)
                Exit Sub

            End Try

            sFullFilename = sFullFilename.Replace("/", String.Empty)
            ' StreamWriter creates or overwrites the file, so each export replaces the file's
            ' whole contents.
            sw = New StreamWriter(sFullFilename)


            sDataline = String.Empty
            If blAddDateHeader Then
                sDataline = "Date & time of Trace = " & GetDate() & " " & GetTime()
                sw.WriteLine(sDataline)
            End If

            If blAddRackNameHeader Then
                sDataline = "Rack Base Name: " & sRackID
                sw.WriteLine(sDataline)
            End If

            Dim iColIndex As Integer = 0
            Dim iRowIndex As Integer = 0
            ' If RackData was never set, this throws, and the outer handler reports the error
            ' after the file has already been opened.
            Dim iMaxRowIndex As Integer = sRackData.GetUpperBound(0)
            Dim iMaxColIndex As Integer = sRackData.GetUpperBound(1)

            ' Row order: the outer loop picks the letter (A, B, ...) from the second dimension and
            ' the inner loop numbers the positions along the first. For a 12 by 8 array this gives
            ' A01 to A12, then B01, and so on, 96 lines in all.
            If sOrderByColumn = "Row" Then
                For iRowIndex = 0 To iMaxColIndex
                    For iColIndex = 0 To iMaxRowIndex
                        sDataline = "  "
                        Dim sLetter As String = Chr(iRowIndex + 65)
                        ' Pads to two digits, so index 8 becomes "09" and index 9 becomes "10".
                        If iColIndex < 9 Then sLetter += "0"
                        sLetter += (iColIndex + 1).ToString
                        sDataline += sLetter
                        sDataline += sDelimiter.Substring(0, 1)
                        sDataline += (vbTab)
                        ' Letter A reads the last second-dimension slot (7 in a 12 by 8 array), so
                        ' the rows are written in reverse of their storage order.
                        sDataline += sRackData(iColIndex, iMaxColIndex - iRowIndex)
                        sw.WriteLine(sDataline)
                    Next
                Next
            ElseIf sOrderByColumn = "Column" Then
                ' Column order: the numbered position changes slowest, giving A01, B01, ... H01,
                ' then A02. Each label still points to the same array cell as in row order.
                For iColIndex = 0 To iMaxRowIndex
                    For iRowIndex = 0 To iMaxColIndex
                        sDataline = "  "
                        Dim sLetter As String = Chr(iRowIndex + 65)
                        If iColIndex < 9 Then sLetter += "0"
                        sLetter += (iColIndex + 1).ToString
                        sDataline += sLetter
                        sDataline += sDelimiter.Substring(0, 1)
                        sDataline += (vbTab)
                        sDataline += sRackData(iColIndex, iMaxColIndex - iRowIndex)
                        sw.WriteLine(sDataline)
                    Next
                Next
            Else
                'Write out file in rack layout
                For iRowIndex = 0 To iMaxColIndex
                    sDataline = String.Empty
                    For iColIndex = 0 To iMaxRowIndex
                        ' Rack layout writes one line per second-dimension slot, again starting
                        ' from the highest, with the cells joined by the delimiter character.
                        sDataline += sRackData(iColIndex, iMaxColIndex - iRowIndex)
                        sDataline += sDelimiter.Substring(0, 1)
                    Next
                    ' remove last delimiter
                    sDataline = sDataline.Remove(sDataline.Length - 1, 1)
                    sw.WriteLine(sDataline)
                Next
            End If

            sw.Close()
            sw = Nothing

            GC.Collect()
            GC.Collect()
        Catch ex As Exception
            ' The file is let go and the user is told that the export failed.
            If sw IsNot Nothing Then sw.Close()
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
            MessageBox.Show(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Returning True makes the property grid show a drop-down list for the properties that use
    ''' this converter.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

        Return True

    End Function


    ''' <summary>
    ''' The list is chosen by the name of the property being edited. Values typed outside the list
    ''' can still be accepted, and any ResultsOrder other than "Row" or "Column" falls through to
    ''' rack layout.
    ''' </summary>
    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

        Dim sName As String = context.PropertyDescriptor.Name

        If sName = "ResultsOrder" Then
            Dim s() As String = New String() {"Column", "Row", "Rack Layout"}
            Return New TypeConverter.StandardValuesCollection(s)
        ElseIf sName = "Delimiter" Then
            Dim s() As String = New String() {", (Comma)", "; (Semi-Colon)", "_ (Underscore)", "- (Dash)", "  (Space)"}
            Return New TypeConverter.StandardValuesCollection(s)
        Else

            ' Any other property using this converter is offered this two-entry list.
            Dim s As String() = New String() {"NULL", "NULL"}

            Return New TypeConverter.StandardValuesCollection(s)
        End If

    End Function

End Class
