Imports System.Net.Sockets
Imports System.Reflection
Imports System.Xml

''' <summary>
''' Holds the TCP command letters, port settings and data-format options shown in a property grid,
''' and also acts as the StringConverter that fills the grid's drop-down lists. The properties that
''' name this class in TypeConverterAttribute get their choices from GetStandardValues below, keyed
''' by the property's name.
''' </summary>
Public Class TCPCommands
    Inherits System.ComponentModel.StringConverter

#Region "Command Parameters"

    ''' <summary>
    ''' Each command is one character. The command setters below keep only the first character of
    ''' any longer value, so the letters can be compared one character at a time.
    ''' </summary>
    Private sStartScan As String = "S"
    Private sChangeProduct As String = "P"
    Private sExportData As String = "D"
    Private sGetCurrentProduct As String = "C"
    Private sGetValidProducts As String = "V"
    Private sLastErrorMessage As String = "E"
    Private sLastStatus As Object = "L"
    Private sGetRackID As String = "B"
    Private sSetRackID As String = "I"
    Private sGetRackOrientation As String = "O"
    Private sGetRackPresent As String = "R"
    Private sGetSetExpectedTubes As String = "A"
    Private sGetReads As String = "F"
    Private sGetNoReads As String = "G"
    Private sGetNoTubes As String = "H"
    Private sGetStringStatus As String = "J"
    Private sGetDecodeTime As String = "K"

    ''' <summary>
    ''' Reply text used to acknowledge commands, exposed as cmdAck. Unlike the command letters it is
    ''' not cut to one character, so it may be any length.
    ''' </summary>
    Private sAck As String = "OK"

#End Region

#Region "Port Settings"

    ''' <summary>
    ''' Default listening port, exposed and changed through PortNumber.
    ''' </summary>
    Private iTCPPort As Integer = 8000
    Private blUseLoopback As Boolean = False
    ''' <summary>
    ''' Public two-dimensional grid of rack results. It is filled either directly or through the
    ''' write-only RackData property, and nothing in this class reads it back.
    ''' </summary>
    Public sRackData(,) As String = Nothing
    ''' <summary>
    ''' The default must match one of the three entries GetStandardValues offers for IPAddressMode,
    ''' or the drop-down opens with no matching item.
    ''' </summary>
    Private sIPAddressMode As String = "Automatic IP Address"

#End Region

#Region "Data"
    'Data Format
    Private sPrefix As String = String.Empty
    Private sSuffix As String = String.Empty
    ''' <summary>
    ''' Holds the full drop-down label, with the character followed by its name in brackets, not the
    ''' bare delimiter character. The same labels are listed for Delimiter in GetStandardValues.
    ''' </summary>
    Private sDelimiter As String = ", (Comma)"
    Private blSendDataLength As Boolean = False
    ''' <summary>
    ''' Public rack name. Callers may set it directly or through the write-only RackID property,
    ''' which writes this same field.
    ''' </summary>
    Public sRackID As String = String.Empty
    ''' <summary>
    ''' Either "Column" or "Row", the two values GetStandardValues lists for ResultsOrder.
    ''' </summary>
    Private sResultsOrder As String = "Column"
    ''' <summary>
    ''' In .NET custom format strings, yyyy is the four-digit year, MM the two-digit month and dd
    ''' the day. The default is the first entry in the DateFormat list.
    ''' </summary>
    Private sDateFormat As String = "yyyyMMdd"
    ''' <summary>
    ''' In .NET custom format strings, hh is the 12-hour clock and no tt is present. If this default
    ''' is used that way, 14:05:09 and 02:05:09 both come out as "02:05:09".
    ''' </summary>
    Private sTimeFormat As String = "hh:mm:ss"
    'Additional fields
    Private blAddDate As Boolean = False
    Private blAddTime As Boolean = False
    Private blSendRackNameLine As Boolean = False
    Private Server As TcpListener
    Private Stream As NetworkStream
    Private sData As String = String.Empty
    Private blSendLocations As Boolean = False
    Private blLineEnd As Boolean = True
#End Region

#Region "TCP Variables"
    ''' <summary>
    ''' Eight status bytes, all zero at construction.
    ''' </summary>
    Private m_Status() As Byte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
    Private sUserIP As String = String.Empty
    Private blEchoCommands As Boolean = True

#End Region


#Region "Properties"
    ''' <summary>
    ''' Holds the result of GetPrefix for the last Prefix value. The Prefix setter is the only place
    ''' in this class that updates it.
    ''' </summary>
    Private _TempPrefix As String = String.Empty

    Public ReadOnly Property TempPrefix() As String
        Get
            Return _TempPrefix
        End Get
    End Property

    Private _TempSuffix As String = String.Empty

    Public ReadOnly Property TempSuffix() As String
        Get
            Return _TempSuffix
        End Get
    End Property
    ''' <summary>
    ''' Write-only, so the rack name is read back through the public sRackID field rather than
    ''' through this property.
    ''' </summary>
    Public WriteOnly Property RackID() As String
        Set(value As String)
            sRackID = value
        End Set
    End Property
#End Region

#Region "Settings Props"

    ''' <summary>
    ''' The attributes on each settings property give the property grid its category, label and help
    ''' text. The property name itself is the key GetStandardValues switches on.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("Data Export"), System.ComponentModel.DescriptionAttribute("Option to export the rack name to each line in the data file"), System.ComponentModel.DisplayName("Export Rack Name to each line")> _
 Public Property SendRackNameLine() As Boolean
        Get
            Return blSendRackNameLine
        End Get
        Set(ByVal value As Boolean)
            blSendRackNameLine = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Format"), _
     System.ComponentModel.Description("Option to echo any recieved command at the end of the ok response.  E.g. A command of S will receive an OKS response (if the acknowledge command is set to OK"), _
    System.ComponentModel.DisplayName("Echo received commands")> _
    Public Property EchoCommands() As Boolean
        Get
            Return blEchoCommands
        End Get
        Set(ByVal value As Boolean)
            blEchoCommands = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Format"),
    System.ComponentModel.TypeConverterAttribute(GetType(TCPCommands)),
     System.ComponentModel.DisplayName("Date format"),
     System.ComponentModel.Description("Presentation style for the date information  (y = year; M = month; d = day; MMM = month abbreviation; MMMM = month full name)")> _
    Public Property DateFormat() As String
        Get
            Return sDateFormat
        End Get
        Set(ByVal value As String)
            sDateFormat = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Format"),
     System.ComponentModel.TypeConverterAttribute(GetType(cTCPServer)),
     System.ComponentModel.Description("Presentation style for the time information (h = hour; m = minute; s = second; t = PM/AM)"),
     System.ComponentModel.DisplayName("Time Format")> _
    Public Property TimeFormat() As String
        Get
            Return sTimeFormat
        End Get
        Set(ByVal value As String)
            sTimeFormat = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Export"),
     System.ComponentModel.DisplayName("Export Date to each line"),
     System.ComponentModel.Description("Choice to export the date to each data record")> _
    Public Property AddDate() As Boolean
        Get
            Return blAddDate
        End Get
        Set(value As Boolean)
            blAddDate = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Export"),
     System.ComponentModel.DisplayName("Export Time to each line"),
     System.ComponentModel.Description("Choice to export the time to each data record")> _
  Public Property AddTime() As Boolean
        Get
            Return blAddTime
        End Get
        Set(value As Boolean)
            blAddTime = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Port Configuration"), _
    System.ComponentModel.Description("User Defined IP address."), _
    System.ComponentModel.DisplayName("User Defined IP Address")> _
    Public Property UserIP() As String
        Get
            Return sUserIP
        End Get
        Set(ByVal value As String)
            sUserIP = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Format"), _
     System.ComponentModel.TypeConverterAttribute(GetType(TCPCommands)), _
    System.ComponentModel.Description("Option to order results by column or by row."), _
    System.ComponentModel.DisplayName("Order results by")> _
    Public Property ResultsOrder() As String
        Get
            Return sResultsOrder
        End Get
        Set(ByVal value As String)
            sResultsOrder = value
        End Set
    End Property

    Public WriteOnly Property RackData() As String(,)
        Set(ByVal value As String(,))
            sRackData = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.Description("This text is returned by the scanner to acknowledge commands"), _
    System.ComponentModel.DisplayName("Acknowledge Text")> _
    Public Property cmdAck() As String
        Get
            Return sAck
        End Get
        Set(ByVal value As String)
            sAck = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
      System.ComponentModel.DisplayName("Set Rack Name"), _
      System.ComponentModel.Description("Command to set the rack id.  Data after the command is used as the rack id.  Command Structure: i[Rack Name]  E.g. IBrimerel_Rack sets the rack name to 'Brimerel_Rack'")> _
      Public Property cmdSetRackID() As String
        Get
            Return sSetRackID
        End Get
        Set(ByVal value As String)
            ' Keeps only the first character, so "IX" is stored as "I", and an empty string is
            ' stored as empty. A Nothing value throws on the Length check. The other single-letter
            ' command setters follow the same rule.
            If value.Length > 1 Then value = value.Substring(0, 1)
            sSetRackID = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
       System.ComponentModel.DisplayName("Change Product"), _
       System.ComponentModel.Description("Command to change and load the specified product.  Data after the command specifies the product.  Command Structure: P[Number of rows][Number of Columns]  E.g. P0812 specifies change product to 8x12 (96 tube) rack")> _
    Public Property cmdChangeProduct() As String
        Get
            Return sChangeProduct
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sChangeProduct = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Get Rack Name"), _
    System.ComponentModel.Description("Command to request the Rack ID to be returned.  E.g. G might return ‘OKGBrimerel_Rack’ if the rack name is ‘Brimerel_Rack’")> _
    Public Property cmdGetRackID() As String
        Get
            Return sGetRackID
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sGetRackID = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Get Data"), _
    System.ComponentModel.Description("Command to request the decoded data to be returned.")> _
    Public Property cmdGetData() As String
        Get
            Return sExportData
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sExportData = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Start Scan"), _
    System.ComponentModel.Description("Command to start scan")> _
    Public Property cmdStartScan() As String
        Get
            Return sStartScan
        End Get
        Set(ByVal value As String)
            ' Unlike the other command setters, this one stores the whole value without cutting it
            ' to one character.
            sStartScan = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Get Scanner Status"), _
    System.ComponentModel.Description("Command to request the scanner status to be returned")> _
    Public Property cmdGetStatus() As String
        Get
            Return sLastStatus
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sLastStatus = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Get Current Product"), _
    System.ComponentModel.Description("Command to request the current product i.d. to be returned")> _
    Public Property cmdGetCurrentProduct() As String
        Get
            Return sGetCurrentProduct
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sGetCurrentProduct = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Get / Set Expected No of Tubes"), _
    System.ComponentModel.Description("Command to get or set the expected number of tubes. If just the command is sent then the expected number of tubes is returned" & vbCrLf & _
          "If a numeric value follows the command then the expected number of tubes is set to this value")> _
    Public Property cmdGetSetExpectedTubes() As String
        Get
            Return sGetSetExpectedTubes
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sGetSetExpectedTubes = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Get Number of Reads"), _
    System.ComponentModel.Description("Command to get the number of Reads.")> _
    Public Property cmdGetReads() As String
        Get
            Return sGetReads
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sGetReads = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Get Number of No Reads"), _
    System.ComponentModel.Description("Command to get the number of No Reads.")> _
    Public Property cmdGetNoReads() As String
        Get
            Return sGetNoReads
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sGetNoReads = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Get Number of No Tubes"), _
    System.ComponentModel.Description("Command to get the number of No Tubes.")> _
    Public Property cmdGetNoTubes() As String
        Get
            Return sGetNoTubes
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sGetNoTubes = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
    System.ComponentModel.DisplayName("Get Decode Time"), _
        System.ComponentModel.Description("Command to get the last decode time in msec.")> _
    Public Property cmdGetDecodeTime() As String
        Get
            Return sGetDecodeTime
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sGetDecodeTime = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Command Set"), _
     System.ComponentModel.DisplayName("Get String Status"), _
     System.ComponentModel.Description("Command to get the status of the scanner in a string format." & vbCrLf & _
           "Return values are 'Ready', 'Scanning', 'DataReady'")> _
    Public Property cmdGetStringStatus() As String
        Get
            Return sGetStringStatus
        End Get
        Set(ByVal value As String)
            If value.Length > 1 Then value = value.Substring(0, 1)
            sGetStringStatus = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Format"), _
        System.ComponentModel.DisplayName("Send Data Length"), _
        System.ComponentModel.Description("Option to send the data length within the data string")> _
    Public Property SendDataLength() As Boolean
        Get
            Return blSendDataLength
        End Get
        Set(ByVal value As Boolean)
            blSendDataLength = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Format"),
     System.ComponentModel.DisplayName("Delimiter Character"),
     System.ComponentModel.TypeConverterAttribute(GetType(TCPCommands)),
     System.ComponentModel.Description("Delimiter character to seperate the data fields")> _
    Public Property Delimiter() As String
        Get
            Return sDelimiter
        End Get
        Set(ByVal value As String)
            sDelimiter = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Export"),
     System.ComponentModel.DisplayName("Export Tube Rack Location to each line"),
     System.ComponentModel.Description("Option to export the rack locations for each code")> _
    Public Property SendLocations() As Boolean
        Get
            Return blSendLocations
        End Get
        Set(ByVal value As Boolean)
            blSendLocations = value
        End Set
    End Property

#End Region

#Region "Port Parameters"

    <System.ComponentModel.CategoryAttribute("Port Configuration"), _
      System.ComponentModel.DisplayName("IP Address mode"), _
    System.ComponentModel.Description("Option to automatically determine the network IP Address or to use the local loopback IP Address (127.0.0.1)"),
    System.ComponentModel.TypeConverterAttribute(GetType(TCPCommands))> _
    Public Property IPAddressMode() As String
        Get
            Return sIPAddressMode
        End Get
        Set(ByVal value As String)
            sIPAddressMode = value
        End Set
    End Property


    <System.ComponentModel.CategoryAttribute("Port Configuration"), _
      System.ComponentModel.DisplayName("Port Number"), _
      System.ComponentModel.Description("The TCP/IP port number to listen on")> _
    Public Property PortNumber() As Integer
        Get
            Return iTCPPort
        End Get
        Set(ByVal value As Integer)
            iTCPPort = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Format"), _
    System.ComponentModel.DisplayName("Use Delimiter Character at line end"), _
    System.ComponentModel.Description("Option to include the delimiter character at the end of each data line")> _
    Public Property LineEnd() As Boolean
        Get
            Return blLineEnd
        End Get
        Set(ByVal value As Boolean)
            blLineEnd = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Format"), _
    System.ComponentModel.DisplayName("Prefix Character"), _
    System.ComponentModel.Description("Optional prefix characters to write to the start of each line.  Use square brackets to specify a control character, e.g. For Carriage Return, enter [13].  If using a control character, no other text must be used or the prefix will be displayed as the whole string")> _
    Public Property Prefix() As String
        Get
            Return sPrefix
        End Get
        Set(ByVal value As String)
            ' Keeps the text exactly as typed so the grid shows it unchanged. The GetPrefix result
            ' is kept separately in _TempPrefix and read through TempPrefix.
            sPrefix = value
            _TempPrefix = GetPrefix(value)
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Data Format"), _
    System.ComponentModel.DisplayName("Suffix Character"), _
    System.ComponentModel.Description("Optional suffix characters to write to the end of each line.  Use square brackets to specify a control character, e.g. For Carriage Return, enter [13].  If using a control character, no other text must be used or the suffix will be displayed as the whole string")> _
    Public Property Suffix() As String
        Get
            Return sSuffix
        End Get
        Set(ByVal value As String)
            sSuffix = value
            ' The suffix goes through the same GetPrefix as the prefix. The result is read through
            ' TempSuffix, while Suffix returns the raw text.
            _TempSuffix = GetPrefix(value)
        End Set
    End Property

#End Region

#Region "Combobox values"
    ''' <summary>
    ''' Returning True makes the property grid show a drop-down for every property that uses this
    ''' converter. TypeConverter's default GetStandardValuesExclusive of False is not overridden, so
    ''' values typed outside the list are still accepted.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        ' Needs a context that carries a PropertyDescriptor, which the property grid supplies. A
        ' Nothing context, or one without a descriptor, throws here. The returned Name is the
        ' declared property name, such as "IPAddressMode", not its DisplayName.
        Dim sPropertyName As String = context.PropertyDescriptor.Name
        Select Case sPropertyName
            ' The three modes choose between the loopback address, an address found automatically
            ' and the address typed into UserIP.
            Case "IPAddressMode"
                Dim sIP As String() = {"Loopback Address", "Automatic IP Address", "User Defined Address"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sIP)
            Case "DateFormat"
                Dim sDateFormats As String() = {"yyyyMMdd", _
                                                  "yyMMdd", _
                                                  "ddMMyyyy", _
                                                  "ddMMyy", _
                                                  "yyMMMdd", _
                                                  "ddMMMyy", _
                                                  "yyMMMMdd", _
                                                  "ddMMMMyy", _
                                                  "yyyyMMMMdd", _
                                                  "ddMMMMyyyy"}

                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sDateFormats)
            ' Entries without tt have no AM/PM designator, so with hh's 12-hour clock, morning and
            ' afternoon times format the same. The tt entries add the designator.
            Case "TimeFormat"
                Dim sTimeFormats As String() = {"hhmmss", _
                                                  "ssmmhh", _
                                                  "hh:mm:ss", _
                                                  "ss:mm:hh", _
                                                  "hhmmsstt", _
                                                  "ssmmhhtt", _
                                                  "hh:mm:ss tt", _
                                                  "ss:mm:hh tt"}

                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sTimeFormats)
            Case "Delimiter"
                Dim sDelimiters As String() = {", (Comma)", _
                                                  "; (Semi-Colon)", _
                                                  "_ (Underscore)", _
                                                  "- (Dash)", _
                                                  "  (Space)"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sDelimiters)
            ' Only these two values are offered, matching the sResultsOrder default of "Column".
            Case "ResultsOrder"
                Dim sOrder As String() = {"Column", _
                                              "Row"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sOrder)

            ' Any other property that names this converter gets two "NULL" entries instead of
            ' Nothing, so the grid still has a collection to show.
            Case Else
                Dim sOrder As String() = {"NULL", _
                                              "NULL"}
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(sOrder)
        End Select
    End Function
#End Region


End Class

''' <summary>
''' Packs scanner state into eight bits. Each Boolean property maps to one fixed bit, and GetStatus
''' turns the bits into one integer. StringStatus is kept apart and is not changed by any bit
''' setter.
''' </summary>
Public Class cStatus
    ''' <summary>
    ''' Bit positions: 0 initialised, 1 scanning, 2 complete, 3 data ready, 4 data sent, 5 96-rack
    ''' and 7 error.
    ''' </summary>
    Private bStatus As New BitArray(8)
    Private sStringStatus As String = "Ready"

    ''' <summary>
    ''' A new BitArray already starts all False. SetAll states that the status starts at 0.
    ''' </summary>
    Public Sub New()
        bStatus.SetAll(False)
    End Sub

    Public Property isInitialised() As Boolean
        Get
            Return bStatus.Get(0)
        End Get
        Set(ByVal value As Boolean)
            bStatus.Set(0, value)
        End Set
    End Property

    Public Property isScanning() As Boolean
        Get
            Return bStatus.Get(1)
        End Get
        Set(ByVal value As Boolean)
            bStatus.Set(1, value)
        End Set
    End Property

    Public Property isComplete() As Boolean
        Get
            Return bStatus.Get(2)
        End Get
        Set(ByVal value As Boolean)
            bStatus.Set(2, value)
        End Set
    End Property


    Public Property DataReady() As Boolean
        Get
            Return bStatus.Get(3)
        End Get
        Set(ByVal value As Boolean)
            ' Any write to DataReady, True or False, also clears DataSent (bit 4). Set DataReady
            ' before DataSent, or the DataSent flag is lost.
            bStatus.Set(3, value)
            bStatus.Set(4, False)
        End Set
    End Property

    Public Property DataSent() As Boolean
        Get
            Return bStatus.Get(4)
        End Get
        Set(ByVal value As Boolean)
            bStatus.Set(4, value)
        End Set
    End Property

    Public Property is96Rack() As Boolean
        Get
            Return bStatus.Get(5)
        End Get
        Set(ByVal value As Boolean)
            bStatus.Set(5, value)
        End Set
    End Property

    Public Property isError() As Boolean
        Get
            Return bStatus.Get(7)
        End Get
        Set(ByVal value As Boolean)
            bStatus.Set(7, value)
        End Set
    End Property

    ''' <summary>
    ''' Recomputed from the bits on every read, so it always reflects the current flags.
    ''' </summary>
    Public ReadOnly Property GetStatus() As Integer
        Get
            Return GetStatusInt()
        End Get
    End Property

    ''' <summary>
    ''' Adds 2^i for each set bit, giving a value from 0 to 255 with bit i weighted 2^i. For
    ''' example, initialised (bit 0) and data ready (bit 3) give 1 + 8 = 9, and adding error (bit 7)
    ''' gives 137.
    ''' </summary>
    Private Function GetStatusInt() As Integer
        Try
            Dim _Total As Integer = 0
            ' Walking from 7 down to 0 has no effect on the sum, since addition does not depend on
            ' order.
            For i As Integer = 7 To 0 Step -1
                If bStatus.Get(i) = True Then _Total += 2 ^ i
            Next

            Return _Total
        Catch ex As Exception
            ' After logging, control falls out of the Try without a Return, so the function
            ' returns Integer's default of 0.
            System.Diagnostics.Trace.TraceError(MethodInfo.GetCurrentMethod().Name & Now.ToString & " Error is: " & ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Free text such as 'Ready', 'Scanning' or 'DataReady', per the cmdGetStringStatus
    ''' description. It starts as "Ready" and is only changed through this setter.
    ''' </summary>
    Public Property StringStatus() As String
        Get
            Return sStringStatus
        End Get
        Set(ByVal value As String)
            sStringStatus = value
        End Set
    End Property


End Class
''' <summary>
''' Keeps user records as five parallel arrays, where index i in each array belongs to the same
''' user. ReadUsers fills the arrays from Users.xml, WriteUsers saves them back, and the lookup
''' methods search UserNames and read the other arrays at the same index.
''' </summary>
Public Class cUserXML
    ''' <summary>
    ''' Auto-implemented properties. VB names their hidden backing fields with a leading underscore,
    ''' which is why the methods below use _FirstNames, _UserNames and the rest directly.
    ''' </summary>
    Property FirstNames() As String()
    Property LastNames() As String()
    Property UserNames() As String()
    Property UserLevels() As String()
    Property Passwords() As String()

    ''' <summary>
    ''' Returns the first and last name joined by a space, or an empty string if the user name is
    ''' not found or the arrays are Nothing. Array.IndexOf then throws, and the exception is caught
    ''' and logged.
    ''' </summary>
    Friend Function GetNameByUserName(ByVal UserName As String)
        Dim strName As String = String.Empty

        Try

            'Find the index of the current username in the array
            Dim iNo As Integer = Array.IndexOf(_UserNames, UserName)
            ' Array.IndexOf compares with Equals, so the match is case-sensitive. With duplicate
            ' user names, only the first match is used.
            If iNo > -1 Then
                ' Either part may be Nothing. First "A" with last "B" gives "A B". A Nothing first
                ' name with last "B" gives " B", with a leading space. Both Nothing gives "".
                If _FirstNames(iNo) IsNot Nothing Then strName += _FirstNames(iNo)
                If _LastNames(iNo) IsNot Nothing Then strName += " " & _LastNames(iNo)

            End If

        Catch ex As Exception
            Trace.TraceError(MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try

        ' Empty results for "not found" and for an error cannot be told apart by the caller.
        Return strName

    End Function


    ''' <summary>
    ''' Returns -1 for an unknown user, a wrong password or any exception; 0 for a correct password
    ''' with any level other than "True"; and 1 for a correct password with level "True".
    ''' </summary>
    Friend Function CheckLogin(ByVal sUsername As String, ByVal sPassword As String) As Integer
        ' Starting at -1 means every path that does not reach an assignment below, including a
        ' caught exception, reports a failed login.
        Dim iReturnValue As Integer = -1
        Try
            'Find the index of the current username in the array
            Dim iIndex As Integer = Array.IndexOf(_UserNames, sUsername)
            ' The lookup uses the same first-match rule as GetNameByUserName. The password is then
            ' compared at that same index of the parallel _Passwords array.
            If iIndex > -1 Then
                'Check if the password is correct
                If _Passwords(iIndex) = sPassword Then
                    'If it is see if the user has a high level of access
                    If _UserLevels(iIndex) = "True" Then
                        ' User_Level is stored as text, so only the exact string "True" gives the
                        ' higher level. A value such as "1" or "yes" gives 0.
                        iReturnValue = 1
                    Else
                        iReturnValue = 0
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.TraceError(MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try

        'Return the result
        Return iReturnValue

    End Function


    ''' <summary>
    ''' Loads Users.xml from sConfigFolder into the five arrays and returns True only if all of them
    ''' were filled. A missing file returns False and leaves the arrays as they were.
    ''' </summary>
    Function ReadUsers() As Boolean
        Dim bReturnValue As Boolean = False

        Try
            'Check that the file exists
            Dim xmlFileInfo As New System.IO.FileInfo(sConfigFolder & "\Users.xml")
            ' Returning here happens before any ReDim, so a missing file keeps any users already
            ' in memory.
            If Not xmlFileInfo.Exists Then Return False
        Catch ex As Exception
            ' If FileInfo itself throws, the error only goes to the console and loading is still
            ' attempted in the next Try. A failed Load is then logged and gives False.
            Console.WriteLine(ex.ToString())
        End Try


        Try
            Dim xDoc As New XmlDocument
            Dim xFirstNameList, xLastNameList, xUserNameList, xPasswordList, xLevelList As XmlNodeList
            Dim iNo As Integer
            'Load the document
            xDoc.XmlResolver = Nothing
            ' With XmlResolver set to Nothing, XmlDocument does not fetch external DTDs or
            ' entities while parsing.
            xDoc.Load(sConfigFolder & "\Users.xml")

            ' GetElementsByTagName searches the whole document at any depth. The five lists are
            ' paired only by position, so each user needs all five elements in the same order.
            xFirstNameList = xDoc.GetElementsByTagName("First_Name")
            xLastNameList = xDoc.GetElementsByTagName("Last_Name")
            xUserNameList = xDoc.GetElementsByTagName("User_Name")
            xPasswordList = xDoc.GetElementsByTagName("Password")
            xLevelList = xDoc.GetElementsByTagName("User_Level")

            ' Array sizes come from the First_Name count alone. With no First_Name elements, iNo
            ' is -1, each ReDim gives an empty array, the loop is skipped and the method returns
            ' True.
            iNo = xFirstNameList.Count - 1
            'Redim the arrays
            ReDim _FirstNames(iNo)
            ' ReDim without Preserve discards any users loaded earlier, so the arrays hold only
            ' this file's contents.
            ReDim _LastNames(iNo)
            ReDim _UserNames(iNo)
            ReDim _Passwords(iNo)
            ReDim _UserLevels(iNo)

            For i As Integer = 0 To iNo

                ' If another list is shorter than the First_Name list, its indexer returns Nothing
                ' and InnerText throws. The Catch then returns False with the arrays only partly
                ' filled.
                _FirstNames(i) = xFirstNameList(i).InnerText
                _LastNames(i) = xLastNameList(i).InnerText
                _UserNames(i) = xUserNameList(i).InnerText
                _Passwords(i) = xPasswordList(i).InnerText
                _UserLevels(i) = xLevelList(i).InnerText
            Next

            xDoc = Nothing

            ' Reached only when every record was copied.
            bReturnValue = True
        Catch ex As Exception
            Trace.TraceError(MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Rebuilds Users.xml from the arrays and returns True only if the save completed. The file
    ''' written has a VisionMateSRUsers root and one User element per kept record, using the same
    ''' five tag names ReadUsers reads.
    ''' </summary>
    Function WriteUsers() As Boolean
        Dim bReturnValue As Boolean = False

        Try
            ' The old file is deleted before the new document is built, so a failure later in the
            ' method leaves no Users.xml on disk and returns False.
            Dim xmlFileInfo As New System.IO.FileInfo(sConfigFolder & "\Users.xml")
            If xmlFileInfo.Exists Then
                ' If the delete throws, the error only goes to the console. The Save below then
                ' tries to overwrite the file.
                xmlFileInfo.Delete()
            End If
            xmlFileInfo = Nothing
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try

        Try
            Dim xDoc As New XmlDocument
            Dim xRoot, xElem As XmlElement
            Dim xDecl As XmlDeclaration

            'Load the document
            xDoc.LoadXml("<VisionMateSRUsers></VisionMateSRUsers>")

            'Create the Declaration
            xDecl = xDoc.CreateXmlDeclaration("1.0", "utf-8", "yes")

            'Get the root
            xRoot = xDoc.DocumentElement
            ' Placing the declaration before the root writes an XML header with version 1.0, utf-8
            ' and standalone="yes" at the top of the file.
            xDoc.InsertBefore(xDecl, xRoot)


            ' The loop runs over the length of _FirstNames, so the other four arrays must be at
            ' least as long. If _FirstNames is Nothing, this line throws and the method returns
            ' False.
            For i As Integer = 0 To _FirstNames.Length - 1
                ' Records with a Nothing or empty first name are skipped and not written, so the
                ' next ReadUsers will not see them, and the remaining users move to lower indexes.
                If _FirstNames(i) IsNot Nothing AndAlso _FirstNames(i).Length >= 1 Then
                    'Create a new User node
                    Dim xFirstName, xLastName, xUserName, xPassword, xLevel As XmlElement
                    Dim xFirstNameText, xLastNameText, xUserNameText, xPasswordText, xLevelText As XmlText

                    ' The User element is attached to the root first and filled afterwards.
                    ' Children added later still appear inside it in the saved file.
                    xElem = xDoc.CreateElement("User")
                    xDoc.DocumentElement.AppendChild(xElem)

                    ' These tag names must stay the same as the ones ReadUsers searches for, or
                    ' saved users cannot be read back.
                    xFirstName = xDoc.CreateElement("First_Name")
                    xLastName = xDoc.CreateElement("Last_Name")
                    xUserName = xDoc.CreateElement("User_Name")
                    xPassword = xDoc.CreateElement("Password")
                    xLevel = xDoc.CreateElement("User_Level")

                    ' Each value is written as a text node, so XmlDocument escapes characters such
                    ' as < or & when saving, and InnerText gives them back unchanged on reading.
                    xFirstNameText = xDoc.CreateTextNode(_FirstNames(i))
                    xLastNameText = xDoc.CreateTextNode(_LastNames(i))
                    xUserNameText = xDoc.CreateTextNode(_UserNames(i))
                    xPasswordText = xDoc.CreateTextNode(_Passwords(i))
                    xLevelText = xDoc.CreateTextNode(_UserLevels(i))


                    'Add text to the name elements
                    xFirstName.AppendChild(xFirstNameText)
                    xLastName.AppendChild(xLastNameText)
                    xUserName.AppendChild(xUserNameText)
                    xPassword.AppendChild(xPasswordText)
                    xLevel.AppendChild(xLevelText)

                    'Add the name elements to the user node
                    xElem.AppendChild(xFirstName)
                    ' Appending in this fixed order keeps each User's children in the same
                    ' sequence for every record.
                    xElem.AppendChild(xLastName)
                    xElem.AppendChild(xUserName)
                    xElem.AppendChild(xPassword)
                    xElem.AppendChild(xLevel)
                End If
            Next

            'Save the XML document
            xDoc.Save(sConfigFolder & "\Users.xml")


            xDoc = Nothing

            ' Set only after Save returned without throwing, so True means the file was written.
            bReturnValue = True
        Catch ex As Exception
            Trace.TraceError(MethodInfo.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try

        Return bReturnValue

    End Function

End Class
