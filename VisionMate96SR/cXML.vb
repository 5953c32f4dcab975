Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Writes each rack to an XML file: the rack ID, the date and every location with its code.
''' </summary>
Public Class cXML

    ''' <summary>
    ''' SendRack creates this folder, and any missing parents, when it is absent.
    ''' </summary>
    Private sDirectory As String = "C:\VisionMate Results"
    Private sFilename As String = "Brimerel Rack"
    Private blUseRackID As Boolean = True
    ''' <summary>
    ''' When True, the file name gains a space and the current date and time as ddMMyyyy HHmmss.
    ''' </summary>
    Private blAddDateToFilename As Boolean = True
    Private sRackID As String = String.Empty
    Private sRackData(,) As String = Nothing

    <Category("File Format")> _
    <EditorAttribute(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <Description("Directory in which to store the XML file")> _
    Public Property Directory() As String
        Get
            Return sDirectory
        End Get
        Set(ByVal Value As String)
            sDirectory = Value
        End Set
    End Property

    <Category("File Format")> _
    <Description("Fixed file name, used when the file is not named after the rack id")> _
    <DisplayName("File name")> _
    Public Property Filename() As String
        Get
            Return sFilename
        End Get
        Set(ByVal Value As String)
            sFilename = Value
        End Set
    End Property

    <Category("File Format")> _
    <Description("Option to name the file after the rack id")> _
    <DisplayName("Name file by rack id")> _
    Public Property UseRackIDAsFilename() As Boolean
        Get
            Return blUseRackID
        End Get
        Set(ByVal Value As Boolean)
            blUseRackID = Value
        End Set
    End Property

    <Category("File Format")> _
    <Description("Option to append the date and time to the end of the filename")> _
    <DisplayName("Append Date and time to filename")> _
    Public Property AddDateToFilename() As Boolean
        Get
            Return blAddDateToFilename
        End Get
        Set(ByVal Value As Boolean)
            blAddDateToFilename = Value
        End Set
    End Property

    <Browsable(False)> _
    Public WriteOnly Property RackID() As String
        Set(ByVal Value As String)
            sRackID = Value
        End Set
    End Property

    <Browsable(False)> _
    Public WriteOnly Property RackData() As String(,)
        Set(ByVal Value As String(,))
            sRackData = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes the rack file; RackData is indexed (column, row) with row A last, as the other exports read it.
    ''' </summary>
    Public Sub SendRack()
        Try
            ' With the date option off, each save under the same name replaces the previous file.
            ' With it on, saves in the same second also collide.
            Dim sName As String = If(blUseRackID, sRackID, sFilename)
            If blAddDateToFilename Then sName &= " " & Now.ToString("ddMMyyyy HHmmss")
            ' Only colons are stripped. Any other character not allowed in a file name makes Save
            ' throw, which the handler below catches.
            sName = sName.Replace(":", String.Empty)
            System.IO.Directory.CreateDirectory(sDirectory)

            Dim xDoc As New XmlDocument
            xDoc.AppendChild(xDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            Dim xRack As XmlElement = xDoc.CreateElement("Rack")
            xRack.SetAttribute("ID", sRackID)
            ' This second Now is read separately from the one in the file name, so at a second
            ' boundary the two can differ.
            xRack.SetAttribute("Date", Now.ToString("yyyy-MM-dd HH:mm:ss"))
            xDoc.AppendChild(xRack)
            ' Locations follow the serial export. In a 12 by 8 rack, A01 is sRackData(0, 7) and
            ' H12 is sRackData(11, 0).
            For iRow As Integer = 0 To sRackData.GetUpperBound(1)
                For iCol As Integer = 0 To sRackData.GetUpperBound(0)
                    Dim xTube As XmlElement = xDoc.CreateElement("Tube")
                    xTube.SetAttribute("Location", Chr(65 + iRow) & (iCol + 1).ToString("00"))
                    xTube.InnerText = sRackData(iCol, sRackData.GetUpperBound(1) - iRow)
                    xRack.AppendChild(xTube)
                Next
            Next
            ' TrimEnd prevents a doubled backslash. Both C:\Out and C:\Out\ with name R1 give
            ' C:\Out\R1.xml.
            xDoc.Save(sDirectory.TrimEnd("\"c) & "\" & sName & ".xml")
        Catch ex As Exception
            ' Any failure, including RackData never being set, is logged and shown to the user,
            ' and nothing is rethrown.
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            MessageBox.Show("Failed to write the XML file: " & ex.Message, "XML Export", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class
