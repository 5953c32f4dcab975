' Exports a scanned tube rack to a database table over ODBC, with connection and field-mapping
' settings exposed as attributed properties for a property grid. The class is also the
' StringConverter for several of its own properties. Its constructor reads installed ODBC driver
' and data source names from the registry, and GetStandardValues offers those and fixed option
' lists as drop-downs. A caller sets the settings, then RackData and RackID, then calls SendRack.
' SendRack opens the connection through ConnectToDB, may empty the Results table, writes one row
' per tube or one row per rack as literal INSERT text, and closes the connection in its Finally
' block. Errors are traced and shown in message boxes instead of being thrown to the caller.
Option Strict On
Option Explicit On 

Imports Microsoft.Win32
Imports System.Data.Odbc
''' <summary>
''' Inheriting StringConverter lets the TypeConverter attributes below point back at this class, so
''' one type both holds the settings and supplies their drop-down lists.
''' </summary>
Public Class cODBCConnection
    Inherits ComponentModel.StringConverter

    ''' <summary>
    ''' Shared by ConnectToDB, SendRack and ClearResults. SendRack opens it only when it is not
    ''' already open and closes it again in its Finally block, so each SendRack call starts from a
    ''' fresh open.
    ''' </summary>
    Private Conn As New OdbcConnection
    Private sRackID As String = String.Empty
    ''' <summary>
    ''' Scanned codes indexed as (row, column). The first dimension becomes the location number and
    ''' the second the location letter, with columns read in reverse order by SendRack. It must be
    ''' set through RackData before SendRack; while it is Nothing, GetUpperBound throws and
    ''' SendRack's general catch reports the error.
    ''' </summary>
    Private sRackData As String(,)

    'Date formats
    Private sDateFormat As String = "MM/dd/yyyy"
    Private sTimeFormat As String = "HH:mm:ss"

    Private blUseLeadingZero As Boolean = False         'Option to use leadin zeros in the column index (if the column index is less than 10)
    ''' <summary>
    ''' Kept in step with blUseLeadingZero by the UseLeadingZero setter. It is inserted between
    ''' letter and number only for location numbers 1 to 9, so "A1" becomes "A01" while "A10" is
    ''' unchanged.
    ''' </summary>
    Private sLeadingZero As String = ""

    'Store tube location in single field or seperate fields
    Private sUseSingleFieldForLocation As String = "Single Field"
    ''' <summary>
    ''' SendRack compares sUseSingleFieldForLocation with exactly "Single Field". Any other text,
    ''' not only "Seperate Fields", selects these two columns, and only the per-tube branch reads
    ''' them.
    ''' </summary>
    Private sLocationFieldRow As String = "Tube_Row"
    Private sLocationFieldCol As String = "Tube_Col"
    Private sLocationSingleField As String = "Tube_Location"

    Private sTubeField As String = "Tube_Code"              'The database field to store the bar code

    ''' <summary>
    ''' When True, SendRack in "Tube" mode deletes every row of the fixed table Results before
    ''' inserting, whatever Table is set to. The "Rack" branch never reads this flag.
    ''' </summary>
    Private blClearResults As Boolean = False           'Option for Thermo Pilot system

    'Optional fields
    Private sDateField As String = "Scan_Date"                              'The database field to store the date
    ''' <summary>
    ''' An empty date or time field name leaves that column out of the INSERT entirely, and an empty
    ''' rack ID field name does the same for the rack ID.
    ''' </summary>
    Private sTimeField As String = "Scan_Time"                              'The database field to store the time
    Private sRackIDField As String = "Rack_ID"                              'The database field to store the ID of the rack

    'Extra data fields
    Private sUserColumn1Field As String = "Operator_Name"
    Private sUserColumn1Value As String = "A User"
    ''' <summary>
    ''' When enabled, the value is written as a quoted literal with quotes doubled, while the field
    ''' name is placed into the SQL as typed.
    ''' </summary>
    Private blUserColumn1Enabled As Boolean = False

    Private sUserColumn2Field As String = "Compound_Description"
    Private sUserColumn2Value As String = "Water"
    Private blUserColumn2Enabled As Boolean = False

    ''' <summary>
    ''' SendRack matches only "Tube" and "Rack" exactly. Any other value writes nothing, although
    ''' the connection is still opened and then closed.
    ''' </summary>
    Private sRecordType As String = "Tube"                           'Rack = Record rack details, Tube = Record tube details

#Region "Custom properties"

    ''' <summary>
    ''' The TypeConverter attribute makes the grid show the two choices from GetStandardValues.
    ''' Because GetStandardValuesExclusive is not overridden, typed text is still accepted. SendRack
    ''' reads this property only in "Tube" mode; "Rack" mode always uses the location labels
    ''' themselves as column names.
    ''' </summary>
    <ComponentModel.Description("Option to record the tube location in either one database field, or to record the tube location in two seperate fields (one field contains the row leter and the one field contains the column number.  Only used if the option to add a record for the whole rack is selected"), ComponentModel.DisplayName("Store Tube Location in:"), ComponentModel.Category("Record Tube Details"), ComponentModel.TypeConverter(GetType(cODBCConnection)), ComponentModel.DefaultValue("Single Field")> Public Property UseSingleFieldForLocation() As String
        Get
            Return sUseSingleFieldForLocation
        End Get
        Set(ByVal value As String)
            sUseSingleFieldForLocation = value
        End Set
    End Property
    ''' <summary>
    ''' Receives the combined letter and number, for example "B03", in the per-tube branch of
    ''' SendRack.
    ''' </summary>
    <ComponentModel.Description("The database field name to which the tube location should be written.  Only used if the options to add a record for the whole rack, and to store the tube location in a single field are selected."), ComponentModel.DisplayName("Tube Location Single Field Name"), ComponentModel.Category("Record Tube Details")> Public Property LocationSingleField() As String
        Get
            Return sLocationSingleField
        End Get
        Set(ByVal value As String)
            sLocationSingleField = value
        End Set
    End Property
    ''' <summary>
    ''' With separate fields, this field receives the letter, which comes from the column index. The
    ''' column field receives the number built from the row index, for example "B" and "03".
    ''' </summary>
    <ComponentModel.Description("The database field name to which the row designation of the tube location should be written.  Only used if the options to add a record for the whole rack, and to store the tube location in seperate fields are selected."), ComponentModel.Category("Record Tube Details"), ComponentModel.DisplayName("Tube Location Seperate Field Name Row")> Public Property LocationFieldRow() As String
        Get
            Return sLocationFieldRow
        End Get
        Set(ByVal value As String)
            sLocationFieldRow = value
        End Set
    End Property
    <ComponentModel.Description("The database field name to which the column designation of the tube location should be written.  Only used if the options to add a record for the whole rack, and to store the tube location in seperate fields are selected."), ComponentModel.Category("Record Tube Details"), ComponentModel.DisplayName("Tube Location Seperate Field Name Column")> Public Property LocationFieldCol() As String
        Get
            Return sLocationFieldCol
        End Get
        Set(ByVal value As String)
            sLocationFieldCol = value
        End Set
    End Property
    ''' <summary>
    ''' In both modes each code passes through SqlText, so a code containing a quote is stored
    ''' intact.
    ''' </summary>
    <ComponentModel.Description("The database field name to which the tube code should be written.  Only used if the option to add a record for each tube is selected"), ComponentModel.DisplayName("Tube Code Field"), ComponentModel.Category("Record Tube Details")> Public Property TubeField() As String
        Get
            Return sTubeField
        End Get
        Set(ByVal value As String)
            sTubeField = value
        End Set
    End Property
    <ComponentModel.Category("Record Rack Details"), ComponentModel.Description("Option to include in leading zero in the tube location fields if the column value is less than 10.  i.e. Column 7 would be recorded as Column 07."), ComponentModel.DisplayName("Using Leading Zero in Tube Location")> Public Property UseLeadingZero() As Boolean
        Get
            Return blUseLeadingZero
        End Get
        Set(ByVal value As Boolean)
            blUseLeadingZero = value
            ' Mirrors the flag into sLeadingZero so the SQL builders can concatenate it directly
            ' instead of testing the flag for every tube.
            If value = True Then
                sLeadingZero = "0"
            Else
                sLeadingZero = ""
            End If
        End Set
    End Property
    <ComponentModel.Description("Option to clear the results table before writing to it.  Used with the Thermo Pilot System"), ComponentModel.DisplayName("Clear results before write"), ComponentModel.Category("Pilot System")> Public Property ClearResultsBeforeWrite() As Boolean
        Get
            Return blClearResults
        End Get
        Set(ByVal value As Boolean)
            blClearResults = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field starts as "Tube". The DefaultValue of "Rack" only controls how the grid
    ''' marks and resets the value, not what SendRack sees on a new instance.
    ''' </summary>
    <ComponentModel.Category("Record Method"), ComponentModel.TypeConverter(GetType(cODBCConnection)), ComponentModel.DisplayName("Add new record for each"), ComponentModel.DefaultValue("Rack"), ComponentModel.Description("Option to add a new database record either for each tube or for the whole rack")> Public Property RecordType() As String
        Get
            Return sRecordType
        End Get
        Set(ByVal value As String)
            sRecordType = value
        End Set
    End Property
    <ComponentModel.Category("Data Fields"), ComponentModel.Description("The database field name to which the User Column 1 value should be recorded"), ComponentModel.DisplayName("User Column 1 Field Name")> Public Property UserColumn1Field() As String
        Get
            Return sUserColumn1Field
        End Get
        Set(ByVal value As String)
            sUserColumn1Field = value
        End Set
    End Property
    <ComponentModel.Category("Data Fields"), ComponentModel.DisplayName("User Column 2 Field Name"), ComponentModel.Description("The database field name to which the User Column 2 value should be recorded")> Public Property UserColumn2Field() As String
        Get
            Return sUserColumn2Field
        End Get
        Set(ByVal value As String)
            sUserColumn2Field = value
        End Set
    End Property
    <ComponentModel.DisplayName("User Column 1 Value"), ComponentModel.Category("Data Fields"), ComponentModel.Description("The fixed textual value which should be record in the User Column 1 field")> Public Property UserColumn1Value() As String
        Get
            Return sUserColumn1Value
        End Get
        Set(ByVal value As String)
            sUserColumn1Value = value
        End Set
    End Property
    <ComponentModel.Description("The fixed textual value which should be record in the User Column 2 field"), ComponentModel.DisplayName("User Column 2 Value"), ComponentModel.Category("Data Fields")> Public Property UserColumn2Value() As String
        Get
            Return sUserColumn2Value
        End Get
        Set(ByVal value As String)
            sUserColumn2Value = value
        End Set
    End Property
    <ComponentModel.Category("Data Fields"), ComponentModel.Description("Option to enable / disable the use of User Column 1"), ComponentModel.DisplayName("User Column 1 Enabled")> Public Property UserColumn1Enabled() As Boolean
        Get
            Return blUserColumn1Enabled
        End Get
        Set(ByVal value As Boolean)
            blUserColumn1Enabled = value
        End Set
    End Property
    <ComponentModel.Description("Option to enable / disable the use of User Column 2"), ComponentModel.DisplayName("User Column 2 Enabled"), ComponentModel.Category("Data Fields")> Public Property UserColumn2Enabled() As Boolean
        Get
            Return blUserColumn2Enabled
        End Get
        Set(ByVal value As Boolean)
            blUserColumn2Enabled = value
        End Set
    End Property
    <ComponentModel.Category("Data Fields"), ComponentModel.DisplayName("Date Field Name"), ComponentModel.Description("The database field name to which the date should be recorded")> Public Property DateField() As String
        Get
            Return sDateField
        End Get
        Set(ByVal value As String)
            sDateField = value
        End Set
    End Property
    <ComponentModel.Description("The database field name to which the time should be recorded"), ComponentModel.Category("Data Fields"), ComponentModel.DisplayName("Time Field Name")> Public Property TimeField() As String
        Get
            Return sTimeField
        End Get
        Set(ByVal value As String)
            sTimeField = value
        End Set
    End Property
    <ComponentModel.Description("The database field name to which the rack id should be recorded"), ComponentModel.DisplayName("Rack ID Field Name"), ComponentModel.Category("Data Fields")> Public Property RackIDField() As String
        Get
            Return sRackIDField
        End Get
        Set(ByVal value As String)
            sRackIDField = value
        End Set
    End Property
    ''' <summary>
    ''' Used only in the "SQL Server" and "Oracle" connection strings.
    ''' </summary>
    <ComponentModel.Description("The database server name (if required)"), ComponentModel.DisplayName("Database Server"), ComponentModel.Category("Connection Details")> Public Property Server() As String
        Get
            Return sServer
        End Get
        Set(ByVal value As String)
            sServer = value
        End Set
    End Property
    ''' <summary>
    ''' The file-name editor gives a browse dialog in the grid. The value becomes DBQ for "MS
    ''' Access" and DATABASE for "SQL Server", and it is not used for "Oracle" or "DSN".
    ''' </summary>
    <ComponentModel.Editor(GetType(System.Windows.Forms.Design.FileNameEditor), GetType(Drawing.Design.UITypeEditor)), ComponentModel.DisplayName("Database"), ComponentModel.Category("Connection Details"), ComponentModel.Description("The database to connect to")> Public Property Database() As String
        Get
            Return sDatabase
        End Get
        Set(ByVal value As String)
            sDatabase = value
        End Set
    End Property
    ''' <summary>
    ''' Wrapped in square brackets in both INSERT statements. ClearResults does not use it.
    ''' </summary>
    <ComponentModel.Description("The table name within the database to which data is written"), ComponentModel.Category("Connection Details"), ComponentModel.DisplayName("Table Name")> Public Property Table() As String
        Get
            Return sTable
        End Get
        Set(ByVal value As String)
            sTable = value
        End Set
    End Property
    ''' <summary>
    ''' The drop-down lists the registry DSN names read by the constructor. The value is used only
    ''' when ConnectionType is "DSN".
    ''' </summary>
    <ComponentModel.DisplayName("DSN"), ComponentModel.Category("Connection Details"), ComponentModel.Description("The database source name (DSN) to use (if required)"), ComponentModel.TypeConverter(GetType(cODBCConnection))> Public Property DSN() As String
        Get
            Return sDSN
        End Get
        Set(ByVal value As String)
            sDSN = value
        End Set
    End Property
    ''' <summary>
    ''' The drop-down lists the subkey names read from ODBCINST.INI. The value is placed after
    ''' DRIVER= for the three connection types other than "DSN".
    ''' </summary>
    <ComponentModel.TypeConverter(GetType(cODBCConnection)), ComponentModel.DisplayName("Driver"), ComponentModel.Category("Connection Details"), ComponentModel.Description("The odbc driver to use (if required)")> Public Property Driver() As String
        Get
            Return sDriver
        End Get
        Set(ByVal value As String)
            sDriver = value
        End Set
    End Property
    <ComponentModel.Category("Connection Details"), ComponentModel.Description("The database login user name (if required)"), ComponentModel.DisplayName("Database Login Name")> Public Property LoginName() As String
        Get
            Return sLoginName
        End Get
        Set(ByVal value As String)
            sLoginName = value
        End Set
    End Property
    <ComponentModel.Description("The database login password (if required)"), ComponentModel.Category("Connection Details"), ComponentModel.DisplayName("Database Login Password")> Public Property LoginPassword() As String
        Get
            Return sLoginPassword
        End Get
        Set(ByVal value As String)
            sLoginPassword = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field starts empty despite the DefaultValue of "MS Access". Until a value is
    ''' chosen, ConnectToDB matches no case and builds no connection string.
    ''' </summary>
    <ComponentModel.Category("Connection Details"), ComponentModel.TypeConverter(GetType(cODBCConnection)), ComponentModel.DefaultValue("MS Access"), ComponentModel.DisplayName("Database Connection Type"), ComponentModel.Description("The database connection type to use")> Public Property ConnectionType() As String
        Get
            Return sConnectionType
        End Get
        Set(ByVal value As String)
            sConnectionType = value
        End Set
    End Property

    Private sServer As String = String.Empty
    Private sDatabase As String = String.Empty
    Private sTable As String = String.Empty
    Private sDSN As String = String.Empty
    Private sDriver As String = String.Empty
    Private sLoginName As String = String.Empty
    Private sLoginPassword As String = String.Empty
    Private sConnectionType As String = String.Empty

    ''' <summary>
    ''' Filled by the constructor. These arrays stay Nothing when the registry key is absent or
    ''' reading it fails.
    ''' </summary>
    Private sAvailableDSNs() As String
    Private sAvailableDrivers() As String

    ''' <summary>
    ''' Returns True for every property that uses this converter, so the grid shows a drop-down for
    ''' all five of them.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Picks the list by the name of the property being edited. The converter instance that the
    ''' grid creates from the TypeConverter attribute runs the same constructor, so it reads its own
    ''' copy of the registry lists.
    ''' </summary>
    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Select Case context.PropertyDescriptor.Name
            Case "Driver"
                Return New ComponentModel.TypeConverter.StandardValuesCollection(sAvailableDrivers)
            Case "DSN"
                Return New ComponentModel.TypeConverter.StandardValuesCollection(sAvailableDSNs)
            Case "UseSingleFieldForLocation"
                Dim sTest() As String
                ReDim sTest(1)
                sTest(0) = "Single Field"
                sTest(1) = "Seperate Fields"
                Return New ComponentModel.TypeConverter.StandardValuesCollection(sTest)
            Case "RecordType"
                Dim sTest() As String
                ReDim sTest(1)
                sTest(0) = "Rack"
                sTest(1) = "Tube"
                Return New ComponentModel.TypeConverter.StandardValuesCollection(sTest)
            Case "ConnectionType"
                Dim sTest() As String
                ReDim sTest(3)
                sTest(0) = "MS Access"
                sTest(1) = "SQL Server"
                sTest(2) = "DSN"
                sTest(3) = "Oracle"
                Return New ComponentModel.TypeConverter.StandardValuesCollection(sTest)
            ' Fallback placeholder pair for any other property given this converter. With the
            ' current attributes, only the five named properties reach this method.
            Case Else
                Dim sTest() As String
                ReDim sTest(1)
                sTest(0) = "NULL"
                sTest(1) = "NULL"
                Return New ComponentModel.TypeConverter.StandardValuesCollection(sTest)
        End Select
    End Function
    ''' <summary>
    ''' Every subkey name under ODBCINST.INI becomes an entry in the Driver drop-down. Failures are
    ''' traced only, leaving the array as it was.
    ''' </summary>
    Private Sub GetAvailableODBCDrivers()
        Dim regKey As RegistryKey
        Try
            regKey = Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBCINST.INI")
            If regKey IsNot Nothing Then
                sAvailableDrivers = regKey.GetSubKeyNames
                regKey.Close()
                regKey = Nothing
                GC.Collect()
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the value names under "ODBC Data Sources" in HKEY_LOCAL_MACHINE, which hold system
    ''' DSNs. User DSNs stored under HKEY_CURRENT_USER are not listed.
    ''' </summary>
    Private Sub GetAvailableODBCDSNs()
        Dim regKey As RegistryKey
        Try
            regKey = Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\ODBC Data Sources")
            If regKey IsNot Nothing Then
                sAvailableDSNs = regKey.GetValueNames
                regKey.Close()
                regKey = Nothing
                GC.Collect()
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Runs both for the settings object and for each converter instance the grid creates, so
    ''' registry reading happens every time.
    ''' </summary>
    Sub New()
        'Get the odbc drivers
        GetAvailableODBCDrivers()
        GetAvailableODBCDSNs()
    End Sub

    ''' <summary>
    ''' Only the array reference is stored, so changes the caller makes to the array before SendRack
    ''' appear in the export.
    ''' </summary>
    Public WriteOnly Property RackData() As String(,)
        Set(ByVal value As String(,))
            sRackData = value
        End Set
    End Property
    ''' <summary>
    ''' Written into the rack ID field by SendRack. "Rack" mode skips the field when this is empty,
    ''' while "Tube" mode writes '' instead.
    ''' </summary>
    Public WriteOnly Property RackID As String
        Set(ByVal value As String)
            sRackID = value
        End Set
    End Property

    'Create the connection
    Public Function ConnectToDB() As Boolean
        ' If sConnectionType matches none of the four cases, this stays Nothing. Open then fails
        ' and the general handler returns False.
        Dim ConnectionString As String = Nothing
        Try
            'Determine the type of connection
            Select Case sConnectionType
                Case "SQL Server"
                    ConnectionString = "DRIVER=" & sDriver & ";SERVER=" & sServer & ";UID=" & sLoginName & ";PWD=" & sLoginPassword & ";DATABASE=" & sDatabase & ";"
                Case "MS Access"
                    ConnectionString = "Driver=" & sDriver & ";DBQ=" & sDatabase & ";UID=" & sLoginName & ";PWD=" & sLoginPassword
                Case "Oracle"
                    ConnectionString = "DRIVER=" & sDriver & ";SERVER=" & sServer & ";UID=" & sLoginName & ";PWD=" & sLoginPassword
                Case "DSN"
                    ConnectionString = "dsn=" & sDSN & ";uid=" & sLoginName & ";pwd=" & sLoginPassword & ";"
            End Select
        Catch ex As Exception

        End Try

        'Connect to the database
        Try
            ' Assigning ConnectionString is allowed only while the connection is closed. SendRack
            ' calls this method only when the state is not Open.
            Conn.ConnectionString = ConnectionString
            Conn.Open()
            Return True
        Catch ex As System.Data.DataException
            ' After showing the message, this branch falls through to the final Return False.
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
            MessageBox.Show(ex.Message & " The connection string is: " & ConnectionString, "ODBC Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
            MessageBox.Show(ex.Message & " The connection string is: " & ConnectionString, "ODBC Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        Return False
    End Function

    Public Sub SendRack()
        Try
            ' If opening fails, ConnectToDB shows its own message and returns False. The first
            ' command below then fails on the unopened connection, and a second message comes from
            ' the catch blocks.
            If Conn.State <> ConnectionState.Open Then ConnectToDB()        'Open the database connection
            Select Case sRecordType
                Case "Tube"         'The database is to receive a record for each tube found
                    'Clear the results database table if required
                    If blClearResults Then ClearResults()

                    Dim sSQL As String              'An Odbc database record
                    Dim sFields As String           'A string used to store the fields to be written / populated
                    Dim sValues As String           'A string used to store the values to be written
                    ' The prefix is built once per call and shared by every tube insert. Each
                    ' optional field appends its name to sBuildStart and its literal to
                    ' sBuildMiddle in the same order, keeping names and values aligned. Now is
                    ' read once per field here, so every tube in the rack gets the same date and
                    ' time.
                    Dim sBuildStart As String = "INSERT INTO [" & sTable & "] ("
                    Dim sBuildMiddle As String = ") VALUES ("

                    'Add the date field
                    If sDateField.Length > 0 Then
                        sBuildStart = sBuildStart & sDateField & ","
                        sBuildMiddle = sBuildMiddle & "'" & Now.ToString(sDateFormat) & "',"
                    End If

                    'Add the time field
                    If sTimeField.Length > 0 Then
                        sBuildStart = sBuildStart & sTimeField & ","
                        sBuildMiddle = sBuildMiddle & "'" & Now.ToString(sTimeFormat) & "',"
                    End If

                    'Write the contents of user column 1 if enabled
                    If blUserColumn1Enabled Then
                        sBuildStart = sBuildStart & sUserColumn1Field & ","
                        sBuildMiddle = sBuildMiddle & "'" & SqlText(sUserColumn1Value) & "',"
                    End If

                    'Write the contents of user column 2 if enabled
                    If blUserColumn2Enabled Then
                        sBuildStart = sBuildStart & sUserColumn2Field & ","
                        sBuildMiddle = sBuildMiddle & "'" & SqlText(sUserColumn2Value) & "',"
                    End If

                    'Write the rack ID to the database if the field name is filled in
                    If sRackIDField <> "" Then
                        ' In "Tube" mode the rack ID column is written whenever its name is set,
                        ' even when the ID itself is empty.
                        sBuildStart = sBuildStart & sRackIDField & ","
                        sBuildMiddle = sBuildMiddle & "'" & SqlText(sRackID) & "',"
                    End If

                    'Now store each tube details into a database record
                    Dim iCount As Integer = 0                       'Integer used to count the number of records
                    'Declare and initiate a new ODBC Command
                    Dim CmdODBS As New OdbcCommand
                    'Set the connection for the command
                    CmdODBS.Connection = Conn
                    ' Upper bounds, not lengths. For a rack of 8 rows by 12 columns these are 7
                    ' and 11.
                    Dim iMaxRow As Integer = sRackData.GetUpperBound(0)
                    Dim iMaxCol As Integer = sRackData.GetUpperBound(1)
                    For rRowCount = 0 To iMaxRow                   'Iterate each tube in the row
                        For rColCount = 0 To iMaxCol         'Iterate each tube in the column
                            ' Each tube gets its own field list and value list, which are appended
                            ' after the shared prefix.
                            If sUseSingleFieldForLocation = "Single Field" Then     'Put the location in a single field
                                sFields = sLocationSingleField & "," & sTubeField & ","
                                'Is the row less thant 9.  If it is then format the row so that if it is below 10 then 
                                'the value will be output with a leading zero
                                If rRowCount < 9 Then
                                    ' Example with UseLeadingZero on and iMaxCol = 11: rRowCount =
                                    ' 2 and rColCount = 1 give location "B03", with the code taken
                                    ' from sRackData(2, 10). The letter is Chr(65 + column index),
                                    ' so 0 gives A and 1 gives B.
                                    sValues = "'" & Chr(rColCount + 65) & sLeadingZero & (rRowCount + 1).ToString & "','" & SqlText(sRackData(rRowCount, iMaxCol - rColCount)) & "',"
                                Else
                                    ' Row index 9 and above gives numbers of two or more digits
                                    ' that need no padding; rRowCount = 9 and rColCount = 0 give
                                    ' "A10".
                                    sValues = "'" & Chr(rColCount + 65) & (rRowCount + 1).ToString & "','" & SqlText(sRackData(rRowCount, iMaxCol - rColCount)) & "',"
                                End If
                            Else                                                    'Put the location in seperate fields
                                sFields = sLocationFieldRow & "," & sLocationFieldCol & "," & sTubeField & ","
                                If rRowCount < 9 Then
                                    ' Same values as the single-field branch, split into two
                                    ' literals, for example 'B' and '03'.
                                    sValues = "'" & Chr(rColCount + 65) & "','" & sLeadingZero & (rRowCount + 1).ToString & "','" & SqlText(sRackData(rRowCount, iMaxCol - rColCount)) & "',"
                                Else
                                    sValues = "'" & Chr(rColCount + 65) & "','" & (rRowCount + 1).ToString & "','" & SqlText(sRackData(rRowCount, iMaxCol - rColCount)) & "',"
                                End If
                            End If

                            'Add each row and column to the sql string
                            iCount = iCount + 1
                            'Remove the extra comma at the end
                            sFields = sFields.Substring(0, sFields.Length - 1)
                            ' Drops the trailing comma and closes the VALUES list. The result
                            ' looks like INSERT INTO [T]
                            ' (Scan_Date,Scan_Time,Rack_ID,Tube_Location,Tube_Code) VALUES
                            ' ('d','t','R1','B03','X1').
                            sValues = sValues.Substring(0, sValues.Length - 1) & ")"

                            'Build the final string
                            sSQL = sBuildStart & sFields & sBuildMiddle & sValues
                            'Set the command text for the odbc command
                            CmdODBS.CommandText = sSQL                  'Write the command string
                            ' One statement is executed per tube, with no transaction. If one
                            ' fails, the rows already written stay, and the loop ends at the
                            ' catch.
                            CmdODBS.ExecuteNonQuery()                   'Execute the commandstring
                        Next
                    Next
                ' Writes one row whose column names are the location labels themselves. An 8 by 12
                ' array therefore needs 96 location columns in the table, besides the optional
                ' fields.
                Case "Rack"         'Add a single record for the whole rack.  Use one field for each row / column designation
                    Dim sBuildStart As String = "INSERT INTO [" & sTable & "] ("
                    Dim sBuildMiddle As String = ") VALUES ("

                    'Add the date field
                    If sDateField.Length > 0 Then
                        sBuildStart = sBuildStart & sDateField & ","
                        sBuildMiddle = sBuildMiddle & "'" & Now.ToString(sDateFormat) & "',"
                    End If

                    'Add the time field
                    If sTimeField.Length > 0 Then
                        sBuildStart = sBuildStart & sTimeField & ","
                        sBuildMiddle = sBuildMiddle & "'" & Now.ToString(sTimeFormat) & "',"
                    End If

                    'Write the contents of user column 1 if enabled
                    If blUserColumn1Enabled Then
                        sBuildStart = sBuildStart & sUserColumn1Field & ","
                        sBuildMiddle = sBuildMiddle & "'" & SqlText(sUserColumn1Value) & "',"
                    End If

                    'Write the contents of user column 2 if enabled
                    If blUserColumn2Enabled Then
                        sBuildStart = sBuildStart & sUserColumn2Field & ","
                        sBuildMiddle = sBuildMiddle & "'" & SqlText(sUserColumn2Value) & "',"
                    End If

                    'Write the rack ID to the database if the rack ID and its field name are filled in
                    If sRackID <> "" AndAlso sRackIDField <> "" Then
                        ' Unlike "Tube" mode, both the ID and its field name must be non-empty
                        ' before the column is added.
                        sBuildStart = sBuildStart & sRackIDField & ","
                        sBuildMiddle = sBuildMiddle & "'" & SqlText(sRackID) & "',"
                    End If

                    'Add the rack data
                    Dim iMaxRow As Integer = sRackData.GetUpperBound(0)
                    Dim iMaxCol As Integer = sRackData.GetUpperBound(1)

                    'Loop through each tube location and add to the build string
                    Dim sRowValues As String = ""
                    Dim sColValues As String = ""
                    ' Builds the column names row by row. For iMaxRow = 1 and iMaxCol = 2 with
                    ' leading zero on, the list is A01,B01,C01,A02,B02,C02.
                    For rRowCount = 0 To iMaxRow
                        For rColCount = 0 To iMaxCol
                            If rRowCount < 9 Then
                                sRowValues = sRowValues & Chr(rColCount + 65) & sLeadingZero & (rRowCount + 1).ToString & ","
                            Else
                                sRowValues = sRowValues & Chr(rColCount + 65) & (rRowCount + 1).ToString & ","
                            End If
                        Next
                    Next
                    ' An array with zero length in either dimension leaves this string empty.
                    ' Substring then throws, and the general catch reports it.
                    sRowValues = sRowValues.Substring(0, sRowValues.Length - 1)       'Remove the train comma
                    sBuildStart = sBuildStart & sRowValues                            'Add the start values

                    ' Walks the same order as the name loop, so the Nth value lands in the Nth
                    ' named column. With the column index reversed and iMaxCol = 2, column A01
                    ' receives sRackData(0, 2).
                    For rRowCount = 0 To iMaxRow
                        For rColCount = 0 To iMaxCol
                            sColValues = sColValues & "'" & SqlText(sRackData(rRowCount, iMaxCol - rColCount)) & "',"
                        Next
                    Next
                    sColValues = sColValues.Substring(0, sColValues.Length - 1)       'Remove the trailing comma
                    sBuildMiddle = sBuildMiddle & sColValues & ")"                    'Add the end values

                    'Build the SQL string
                    Dim sSQLString As String = sBuildStart & sBuildMiddle

                    'Declare and initiate a new ODBC Command
                    Dim CmdODBS As New OdbcCommand
                    'Set the connection for the command
                    CmdODBS.Connection = Conn
                    CmdODBS.CommandText = sSQLString        'Write the command string
                    ' The whole rack is written by this single statement, so either the full row
                    ' is inserted or nothing is.
                    CmdODBS.ExecuteNonQuery()               'Execute the commandstring
            End Select
        Catch ex As OdbcException
            ' OdbcException is caught before the general handler. Both handlers show and trace the
            ' error without rethrowing, so the caller never sees a failure.
            MessageBox.Show(ex.Message, "ODBC Export Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.Name & Now.ToString & " Error is: " & ex.ToString)
            MessageBox.Show(ex.Message, "ODBC Export Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Close the database connection
            If (Conn Is Nothing) = False Then
                ' Closes whenever the connection is not Closed and ignores close errors, so the
                ' message the user sees is the one from the export itself.
                If Conn.State <> ConnectionState.Closed Then
                    Try
                        Conn.Close()
                    Catch ex2 As Exception
                        'Do nothing
                    End Try
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Relies on Conn already being open and is called only from the "Tube" branch after
    ''' ConnectToDB. Any exception reaches SendRack's catch blocks, so no inserts run when the
    ''' delete fails.
    ''' </summary>
    Private Sub ClearResults()
        'The Thermo Clinette offers an option to clear the pilot database
        'before recording the results.  This is supplied by clearing the
        'results table which, for the Thermo Pilot system is called "Results".
        Dim sSQL As String = "Delete * FROM Results"

        'Declare and initiate a new ODBC Command
        Dim CmdODBS As New OdbcCommand

        'Set the connection for the command
        CmdODBS.Connection = Conn

        'Write the command string
        CmdODBS.CommandText = sSQL

        'Execute the commandstring
        CmdODBS.ExecuteNonQuery()

    End Sub
    'Double any single quotes so that a value can be placed safely inside a quoted SQL literal
    Private Function SqlText(ByVal value As String) As String
        ' Nothing becomes an empty string, so an unset array cell is stored as an empty literal
        ' instead of raising an error.
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function
End Class
