''' <summary>
''' Keeps a list of user-defined rack layouts as three parallel arrays, with each rack's name and
''' its row and column counts at the same index, and saves and loads that list as custrack.xml in
''' the folder named by sConfigFolder. AddCustomRack and RemoveCustomRack keep the three arrays the
''' same length, and GetIndexByName gives the shared index. ReadCustomRacks replaces all three
''' arrays from the file, and WriteCustomRacks rebuilds the file from them. Errors go to the trace
''' log and reach callers only as a False or -1 result.
''' </summary>
Public Class cCustomRack
    ''' <summary>
    ''' Index i here matches index i in _RackRow and _RackCol, so a caller replacing one array
    ''' through its property must keep all three the same length.
    ''' </summary>
    Private _CustomRackNames() As String
    Private _RackRow() As Integer
    Private _RackCol() As Integer

    Public Property CustomRackNames() As String()
        Get
            Return _CustomRackNames
        End Get
        Set(ByVal value() As String)
            _CustomRackNames = value
        End Set
    End Property

    Friend Property RackRow() As Integer()
        Get
            Return _RackRow
        End Get
        Set(ByVal value() As Integer)
            _RackRow = value
        End Set
    End Property

    Friend Property RackCol() As Integer()
        Get
            Return _RackCol
        End Get
        Set(ByVal value() As Integer)
            _RackCol = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True also when the name is not present, since nothing needs removing; it returns
    ''' False only when an exception was caught.
    ''' </summary>
    Public Function RemoveCustomRack(ByVal Name As String) As Boolean
        Dim blSuccess As Boolean = False
        Dim iIndex As Integer = -1
        Dim iOriginalLength As Integer = 0
        Try
            If _CustomRackNames Is Nothing = False Then
                iIndex = Array.IndexOf(_CustomRackNames, Name)
                ' Holds the last index, not the count: three names give 2, so the temporary arrays
                ' below get two slots.
                iOriginalLength = _CustomRackNames.GetUpperBound(0)
            End If
            If iIndex > -1 Then
                ' build temp arrays to accept data
                Dim tempString(iOriginalLength - 1) As String
                Dim tempINT(iOriginalLength - 1) As Integer
                Dim tempINT2(iOriginalLength - 1) As Integer
                ' remove the location from the first array
                Me._CustomRackNames(iIndex) = Nothing
                ' now remove the nulls and copy to the arrays
                Dim iTempCount As Integer = 0
                For ic As Integer = 0 To iOriginalLength
                    If Me._CustomRackNames(ic) Is Nothing = False Then
                        tempString(iTempCount) = Me._CustomRackNames(ic)
                        tempINT(iTempCount) = Me._RackCol(ic)
                        tempINT2(iTempCount) = Me._RackRow(ic)
                        iTempCount += 1
                    End If
                Next
                ' Removing the only rack gives upper bound -1, so the arrays become empty rather
                ' than Nothing, and WriteCustomRacks then writes a file with no Rack elements.
                ReDim _CustomRackNames(iOriginalLength - 1)
                ReDim _RackCol(iOriginalLength - 1)
                ReDim _RackRow(iOriginalLength - 1)
                Array.Copy(tempString, _CustomRackNames, iOriginalLength)
                Array.Copy(tempINT, _RackCol, iOriginalLength)
                Array.Copy(tempINT2, _RackRow, iOriginalLength)
            End If
            blSuccess = True
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                             " Error is: " & ex.Message)
        End Try
        Return blSuccess
    End Function

    ''' <summary>
    ''' Array.IndexOf matches names exactly and case-sensitively, so an existing name has its sizes
    ''' replaced in place and no duplicate is added.
    ''' </summary>
    Public Function AddCustomRack(ByVal Name As String, ByVal Rows As Integer, _
                                  ByVal Cols As Integer) As Boolean
        Dim blSuccess As Boolean = False
        Try
            Dim iIndex As Integer = -1
            Dim iOriginalLength As Integer = 0
            If _CustomRackNames Is Nothing = False Then
                iIndex = Array.IndexOf(_CustomRackNames, Name)
                ' Here the value is the count, so it is also the index of the new last slot after
                ' growing by one; when the arrays are Nothing it stays 0 and ReDim Preserve
                ' creates one-element arrays.
                iOriginalLength = _CustomRackNames.GetUpperBound(0) + 1
            End If
            If iIndex = -1 Then
                ReDim Preserve _CustomRackNames(iOriginalLength)
                ReDim Preserve _RackCol(iOriginalLength)
                ReDim Preserve _RackRow(iOriginalLength)
                _CustomRackNames(iOriginalLength) = Name
                _RackCol(iOriginalLength) = Cols
                _RackRow(iOriginalLength) = Rows
            Else
                _CustomRackNames(iIndex) = Name
                _RackCol(iIndex) = Cols
                _RackRow(iIndex) = Rows
            End If
            blSuccess = True
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                             " Error is: " & ex.Message)
        End Try
        Return blSuccess
    End Function

    ''' <summary>
    ''' Array.IndexOf throws when no list has been loaded or added yet; the Catch then leaves -1,
    ''' the same result as a name that is not found.
    ''' </summary>
    Public Function GetIndexByName(ByVal RackName As String) As Integer
        Dim iValue As Integer = -1
        Try
            iValue = Array.IndexOf(_CustomRackNames, RackName)
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                             " Error is: " & ex.Message)
        End Try
        Return iValue
    End Function

    Public Function ReadCustomRacks() As Boolean
        Dim blSuccess As Boolean = False
        Try
            Dim fInfo As New System.IO.FileInfo(sConfigFolder & "\custrack.xml")
            ' Only a missing file returns False early; an error while checking is logged and the
            ' load is still attempted.
            If fInfo.Exists() = False Then
                Return False
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                             " Error is: " & ex.Message)
        End Try
        Try
            Dim doc As New Xml.XmlDocument
            ' Clearing the resolver stops the document from fetching external DTDs or entities
            ' while loading.
            doc.XmlResolver = Nothing
            ' load the custom racks xml file
            doc.Load(sConfigFolder & "\custrack.xml")
            Dim xNodes As Xml.XmlNodeList
            Dim xNodes2 As Xml.XmlNodeList
            Dim xNodes3 As Xml.XmlNodeList
            ' Tags are gathered across the whole document and paired by position, so the i-th Name
            ' goes with the i-th Rows and Columns whatever their order inside each Rack; too few
            ' Rows or Columns, or non-numeric text for CInt, throws and returns False after the
            ' arrays were already resized.
            xNodes = doc.GetElementsByTagName("Name")
            xNodes2 = doc.GetElementsByTagName("Rows")
            xNodes3 = doc.GetElementsByTagName("Columns")
            Dim iNumber As Integer = xNodes.Count - 1
            ReDim _CustomRackNames(iNumber)
            ReDim _RackCol(iNumber)
            ReDim _RackRow(iNumber)
            For i As Integer = 0 To iNumber
                _CustomRackNames(i) = xNodes(i).InnerText
                _RackCol(i) = CInt(xNodes3(i).InnerText)
                _RackRow(i) = CInt(xNodes2(i).InnerText)
            Next
            ' unload the xml
            doc = Nothing
            blSuccess = True
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                            " Error is: " & ex.Message)
        End Try
        Return blSuccess
    End Function

    Public Function WriteCustomRacks() As Boolean
        ' With no list there is nothing to save, and the existing file is left untouched.
        If Me._CustomRackNames Is Nothing = True Then Return True

        Dim blSuccess As Boolean = False

        Try
            Dim finfo As New IO.FileInfo(sConfigFolder & "\custrack.xml")
            ' A failed delete is only logged, and the save below still writes the file at the same
            ' path.
            If finfo.Exists = True Then finfo.Delete()
            finfo = Nothing

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                             " Error is: " & ex.Message)
        End Try

        Try
            ' create the required components
            Dim doc As New Xml.XmlDocument
            doc.LoadXml("<VisionMateSRCustomRacks></VisionMateSRCustomRacks>")
            Dim xmlDeclaration As Xml.XmlDeclaration = doc.CreateXmlDeclaration("1.0", "utf-8", "yes")
            ' add the declaration
            Dim root As Xml.XmlElement = doc.DocumentElement
            doc.InsertBefore(xmlDeclaration, root)

            For i As Integer = 0 To _CustomRackNames.Length - 1
                ' create the document structure
                Dim xE1 As Xml.XmlElement = doc.CreateElement("Rack")
                doc.DocumentElement.AppendChild(xE1)
                Dim xe2 As Xml.XmlElement = doc.CreateElement("Name")
                Dim xe3 As Xml.XmlElement = doc.CreateElement("Rows")
                Dim xe4 As Xml.XmlElement = doc.CreateElement("Columns")
                Dim NameText As Xml.XmlText = doc.CreateTextNode(_CustomRackNames(i))
                Dim xml3Text As Xml.XmlText = doc.CreateTextNode(CStr(_RackRow(i)))
                Dim xml4Text As Xml.XmlText = doc.CreateTextNode(CStr(_RackCol(i)))
                xe2.AppendChild(NameText)
                xe3.AppendChild(xml3Text)
                xe4.AppendChild(xml4Text)
                xE1.AppendChild(xe2)
                ' Columns is appended before Rows; ReadCustomRacks looks elements up by tag name,
                ' so this order does not affect loading.
                xE1.AppendChild(xe4)
                xE1.AppendChild(xe3)
            Next
            ' save the XML document and unload
            doc.Save(sConfigFolder & "\custrack.xml")
            doc = Nothing
            blSuccess = True

        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & _
                              " Error is: " & ex.Message)
        End Try

        Return blSuccess
    End Function

End Class
