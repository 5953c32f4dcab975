' These three classes hold the program's settings. cImageControl keeps scanner and decoder values
' behind properties whose setters enforce ranges, and its Category, Description and DisplayName
' attributes are the metadata a PropertyGrid uses to group and label them. cLocationSettings and
' cMainSettings expose public fields and save themselves as XML with XmlSerializer into separate
' files under the folder in sConfigFolder. Loading deserializes into a temporary instance and
' copies each field back onto the current object, so any code already holding a reference to that
' object sees the restored values.
Option Explicit On
Imports System.ComponentModel


''' <summary>
''' Control Variables for Image Settings
''' </summary>
Public Class cImageControl

    ''' <summary>
    ''' Backing fields start at these defaults. A setter given an out-of-range value leaves the
    ''' field unchanged and raises no error, so a bad value simply has no effect.
    ''' </summary>
    Private iContrast As Integer = -(600)
    Private iBrightness As Integer = 200
    Private blUseFilterEvents As Boolean = False
    Private blUseWobble As Boolean = True
    Private iNormalDPI As Integer = 300
    Private iIntensiveDPI As Integer = 400

    Private blVThreshold As Boolean = False
    Private iLowerThreshold As Integer = 1
    Private iUpperThreshold As Integer = 250

    <CategoryAttribute("Scanner"), DescriptionAttribute("Scanner Contrast Level: Valid Range is -999 to 999"), DisplayName("Contrast:")> _
    Public Property Contrast() As Integer
        Get
            Return iContrast
        End Get
        Set(ByVal value As Integer)
            ' The bounds are exclusive, so only -998 to 998 is accepted. For example, setting 999
            ' keeps the previous contrast, such as the default -600.
            If value > -999 And value < 999 Then
                iContrast = value
            End If
        End Set
    End Property

    <CategoryAttribute("Scanner"), DescriptionAttribute("Scanner Brightness Level: Valid Range is -999 to 999"), DisplayName("Brightness:")> _
    Public Property Brightness() As Integer
        Get
            Return iBrightness
        End Get
        Set(ByVal value As Integer)
            ' Uses the same exclusive test as Contrast, so -998 to 998 is stored and anything else
            ' keeps the current brightness.
            If value > -999 And value < 999 Then
                iBrightness = value
            End If
        End Set
    End Property

    <CategoryAttribute("Scanner"), DescriptionAttribute("Scanner Resolution (dpi) for use on normal setting: Max Value is 600"), DisplayName("Resolution Normal:")> _
    Public Property NormalDPI() As Integer
        Get
            Return iNormalDPI
        End Get
        Set(ByVal value As Integer)
            ' Accepts 1 to 600 inclusive. Setting 700 or 0 leaves the default 300 in place.
            If value > 0 And value < 601 Then
                iNormalDPI = value
            End If
        End Set
    End Property

    <CategoryAttribute("Scanner"), DescriptionAttribute("Scanner Resolution (dpi) for use on Intensive setting: Max Value is 600"), DisplayName("Resolution Intensive:")> _
    Public Property IntensiveDPI() As Integer
        Get
            Return iIntensiveDPI
        End Get
        Set(ByVal value As Integer)
            ' Uses the same 1 to 600 check as NormalDPI, with the comparisons written in the other
            ' order.
            If value < 601 And value > 0 Then
                iIntensiveDPI = value
            End If
        End Set
    End Property

    <CategoryAttribute("Decoder"), DescriptionAttribute("Option to alternate image filters on each frame"), DisplayName("Enable Image Filtering:")> _
    Public Property UseFilterEvents() As Boolean
        Get
            Return blUseFilterEvents
        End Get
        Set(ByVal value As Boolean)
            blUseFilterEvents = value
        End Set
    End Property

    <CategoryAttribute("Decoder"), DescriptionAttribute("Option to alter image position on each frame to assist decoding"), DisplayName("Enable Image Movement:")> _
    Public Property UseWobble() As Boolean
        Get
            Return blUseWobble
        End Get
        Set(ByVal value As Boolean)
            blUseWobble = value
        End Set
    End Property

    <CategoryAttribute("Decoder"), DescriptionAttribute("Option to use varying threshold decoding."), DisplayName("Enable Varying Threshold:")> _
    Public Property VaryingThreshold() As Boolean
        Get
            Return blVThreshold
        End Get
        Set(ByVal value As Boolean)
            blVThreshold = value
        End Set
    End Property

   <CategoryAttribute("Decoder"), DescriptionAttribute("Varying Threshold lower limit: Valid Range is 1 to 127."), DisplayName("Varying Threshold Lower Limit:")> _
    Public Property VTLowerThreshold() As Integer
        Get
            Return iLowerThreshold
        End Get
        Set(ByVal value As Integer)
            ' Accepts 1 to 127. The upper limit accepts only 128 to 255, so the two ranges never
            ' overlap and the lower limit always stays below the upper one.
            If value > 0 And value < 128 Then
                iLowerThreshold = value
            End If
        End Set
    End Property

    <CategoryAttribute("Decoder"), DescriptionAttribute("Varying Threshold upper limit: Valid Range is 128 to 255."), DisplayName("Varying Threshold Upper Limit:")> _
    Public Property VTUpperThreshold() As Integer
        Get
            Return iUpperThreshold
        End Get
        Set(ByVal value As Integer)
            ' Accepts 128 to 255. For example, 127 is rejected and 255 is kept.
            If value > 127 And value < 256 Then
                iUpperThreshold = value
            End If
        End Set
    End Property
End Class

''' <summary>
''' Control Variables for User Device Locations
''' </summary>
Public Class cLocationSettings
    ''' <summary>
    ''' XmlSerializer writes public fields as XML elements, so every field here is persisted.
    ''' Coordinates are kept as text such as "0.0" rather than as numbers, in three numbered sets
    ''' plus a frame size.
    ''' </summary>
    Public sDeviceName As String = "CanoScan 4400F"
    Public sLeft1 As String = "0.0"
    Public sTop1 As String = "0.0"
    Public sWidth1 As String = "0.0"
    Public sHeight1 As String = "0.0"
    Public sLeft2 As String = "0.0"
    Public sTop2 As String = "0.0"
    Public sWidth2 As String = "0.0"
    Public sHeight2 As String = "0.0"
    Public sLeft3 As String = "0.0"
    Public sTop3 As String = "0.0"
    Public sWidth3 As String = "0.0"
    Public sHeight3 As String = "0.0"
    Public sFrameHeight As String = "0.0"
    Public sFrameWidth As String = "0.0"

    ''' <summary>
    ''' Saves Control Settings to .config file
    ''' </summary>
    Public Function SaveAppSettings() As Boolean
        ' Declared before the Try so that Finally can still reach and close the writer after an
        ' exception.
        Dim writer As System.IO.StreamWriter = Nothing
        Dim myXmlSerializer As System.Xml.Serialization.XmlSerializer = Nothing

        Try
            'Set the XML Serializer and Filestream Locations
            myXmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(cLocationSettings))
            ' Passing False overwrites the file on every save instead of appending. If the folder
            ' does not exist, this throws and control goes to the Catch.
            writer = New System.IO.StreamWriter(sConfigFolder & "\RackLocations.config", False)
            'Serialize the object to file
            myXmlSerializer.Serialize(writer, Me)
            ' The function returns True only when serialization finishes. Any exception leaves the
            ' return value at its default of False.
            SaveAppSettings = True

        Catch ex As Exception
            ' Failures are only traced with the method name and the exception message; no message
            ' box is shown here.
            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString + " Error is: " + ex.Message)
            If Not (writer Is Nothing) Then writer.Close()
        Finally
            ' Closing the writer flushes the buffered XML to disk. If it were skipped, the file
            ' could be left incomplete and still open.
            If Not (writer Is Nothing) Then writer.Close()
            writer = Nothing
            myXmlSerializer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Load Control Settings from .config file
    ''' </summary>
    Public Function LoadAppSettings() As Boolean
        Dim fs As System.IO.FileStream = Nothing
        Dim reader As System.Xml.Serialization.XmlSerializer = Nothing

        Try
            Dim tempdata As cLocationSettings

            'Load the Serializer and load the file
            reader = New System.Xml.Serialization.XmlSerializer(GetType(cLocationSettings))
            ' This file name must match the one used in SaveAppSettings, or saved locations will
            ' never be found again.
            Dim file As New System.IO.FileInfo(sConfigFolder & "\RackLocations.config")

            'Load the object
            If file.Exists Then
                ' If the file does not exist, this block is skipped and the function returns False
                ' silently, leaving the fields at their current values.
                fs = file.OpenRead()
                ' Malformed or mismatched XML makes Deserialize throw, which sends control to the
                ' Catch. The live object is then not modified at all, because nothing has been
                ' copied yet.
                tempdata = CType(reader.Deserialize(fs), cLocationSettings)

                'Apply the persisted values back to live Objects, if you can
                With tempdata
                    ' Fields are copied one by one so this same instance keeps its identity. A
                    ' field added to the class is saved automatically, but it is only restored if
                    ' a matching line is also added here.
                    Me.sDeviceName = .sDeviceName
                    Me.sLeft1 = .sLeft1
                    Me.sTop1 = .sTop1
                    Me.sWidth1 = .sWidth1
                    Me.sHeight1 = .sHeight1
                    Me.sLeft2 = .sLeft2
                    Me.sTop2 = .sTop2
                    Me.sWidth2 = .sWidth2
                    Me.sHeight2 = .sHeight2
                    Me.sLeft3 = .sLeft3
                    Me.sTop3 = .sTop3
                    Me.sWidth3 = .sWidth3
                    Me.sHeight3 = .sHeight3
                    Me.sFrameWidth = .sFrameWidth
                    Me.sFrameHeight = .sFrameHeight
                End With
                LoadAppSettings = True
            End If

        Catch ex As Exception

            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString + " Error is: " + ex.Message)
            ' Load errors are both traced and shown to the user, so a corrupt file gives visible
            ' feedback.
            MessageBox.Show(ex.Message)

        Finally

            ' Closing the stream in Finally releases the file on both the success and the error
            ' path.
            If (Not fs Is Nothing) Then fs.Close()
            fs = Nothing
            reader = Nothing

        End Try
    End Function

End Class

''' <summary>
''' Control Variables for Main Form
''' </summary>
Public Class cMainSettings
    ''' <summary>
    ''' The defaults of 8 rows by 12 columns give 96 positions, which matches the default of 96 in
    ''' each iExpectedTubes field.
    ''' </summary>
    Public iNumRows As Integer = 8
    Public iNumCols As Integer = 12
    Public iQuickSelect As Integer = -1
    Public blNormalDecode As Boolean = True
    Public blEnableButtons As Boolean = True

    Public blFullScreen As Boolean = False

    Public blExportVP As Boolean = False
    Public blExportCSV As Boolean = False
    Public blExportVMCSV As Boolean = False
    Public blExportODBC As Boolean = False
    Public blExportXL As Boolean = False
    Public blExportXML As Boolean = False
    Public blExportCOM As Boolean = False

    ''' <summary>
    ''' These are independent Boolean fields and nothing here keeps them mutually exclusive. By
    ''' default only the date option is set.
    ''' </summary>
    Public blRackIDDate As Boolean = True
    Public blRackIDManual As Boolean = False
    Public blRackIDAfter As Boolean = False
    Public blRackIDTCP As Boolean = False
    Public blRackIDFixed As Boolean = False

    Public blEnableRack1 As Boolean = True
    Public blEnableRack2 As Boolean = False
    Public blEnableRack3 As Boolean = False
    Public iExpectedTubes1 As Integer = 96
    Public iExpectedTubes2 As Integer = 96
    Public iExpectedTubes3 As Integer = 96
    Public sDefaultDevice As String = "AVA6 Plus"

    Public blShowImageControl As Boolean = False
    Public sRackIDFixed As String = "Brimerel Rack"
    Public sNoRead As String = "No Read"
    Public sNoTube As String = "No Tube"

    Public blStartMinimized As Boolean = False
    Public blAutoLoginAdmin As Boolean = False
    Public blAutoLoginUser As Boolean = False

    Public blEnableTCP As Boolean = False

    Public blDisableZoom As Boolean = False

    ''' <summary>
    ''' Saves Control Settings to .config file
    ''' </summary>
    Public Function SaveAppSettings() As Boolean
        Dim writer As System.IO.StreamWriter = Nothing
        Dim myXmlSerializer As System.Xml.Serialization.XmlSerializer = Nothing

        Try
            'Set the XML Serializer and Filestream Locations
            myXmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(cMainSettings))
            ' Saved in the same folder as RackLocations.config but to a separate file, so each
            ' class can be saved and loaded independently.
            writer = New System.IO.StreamWriter(sConfigFolder & "\MainSettings.config", False)
            'Serialize the object to file
            myXmlSerializer.Serialize(writer, Me)
            ' True only after a full serialization; any exception leaves the default False.
            SaveAppSettings = True

        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString + " Error is: " + ex.Message)
            If Not (writer Is Nothing) Then writer.Close()
        Finally
            If Not (writer Is Nothing) Then writer.Close()
            writer = Nothing
            myXmlSerializer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Load Control Settings from .config file
    ''' </summary>
    Public Function LoadAppSettings() As Boolean
        Dim fs As System.IO.FileStream = Nothing
        Dim reader As System.Xml.Serialization.XmlSerializer = Nothing

        Try
            Dim tempdata As cMainSettings

            'Load the Serializer and load the file
            reader = New System.Xml.Serialization.XmlSerializer(GetType(cMainSettings))
            ' Must stay in step with the file name used by SaveAppSettings above.
            Dim file As New System.IO.FileInfo(sConfigFolder & "\MainSettings.config")

            'Load the object
            If file.Exists Then
                fs = file.OpenRead()
                ' XmlSerializer builds the temporary instance with its field initializers, so
                ' elements missing from an older file keep the class defaults instead of becoming
                ' zero or Nothing.
                tempdata = CType(reader.Deserialize(fs), cMainSettings)

                'Apply the persisted values back to live Objects, if you can
                With tempdata
                    ' Every persisted field needs its own line in this block; one left out would
                    ' be written on save but would revert to its default on each load. The order
                    ' of assignments has no effect.
                    Me.iNumRows = .iNumRows
                    Me.iNumCols = .iNumCols
                    Me.iQuickSelect = .iQuickSelect
                    Me.blNormalDecode = .blNormalDecode

                    Me.blFullScreen = .blFullScreen

                    Me.blExportVP = .blExportVP
                    Me.blExportCSV = .blExportCSV
                    Me.blExportVMCSV = .blExportVMCSV
                    Me.blExportXL = .blExportXL
                    Me.blExportXML = .blExportXML
                    Me.blExportCOM = .blExportCOM
                    Me.blExportODBC = .blExportODBC

                    Me.blRackIDDate = .blRackIDDate
                    Me.blRackIDManual = .blRackIDManual
                    Me.blRackIDAfter = .blRackIDAfter
                    Me.blRackIDTCP = .blRackIDTCP
                    Me.blRackIDFixed = .blRackIDFixed
                    Me.sRackIDFixed = .sRackIDFixed

                    Me.blEnableRack1 = .blEnableRack1
                    Me.blEnableRack2 = .blEnableRack2
                    Me.blEnableRack3 = .blEnableRack3
                    Me.iExpectedTubes1 = .iExpectedTubes1
                    Me.iExpectedTubes2 = .iExpectedTubes2
                    Me.iExpectedTubes3 = .iExpectedTubes3
                    Me.sDefaultDevice = .sDefaultDevice

                    Me.blShowImageControl = .blShowImageControl
                    Me.blEnableButtons = .blEnableButtons
                    Me.sNoRead = .sNoRead
                    Me.sNoTube = .sNoTube
                    Me.blStartMinimized = .blStartMinimized
                    Me.blAutoLoginAdmin = .blAutoLoginAdmin
                    Me.blAutoLoginUser = .blAutoLoginUser
                    Me.blEnableTCP = .blEnableTCP
                    Me.blDisableZoom = .blDisableZoom

                End With
                LoadAppSettings = True
            End If

        Catch ex As Exception

            ' Unlike the cLocationSettings loader, this one shows the message without writing a
            ' Trace entry, and it returns False.
            MessageBox.Show(ex.Message)

        Finally

            ' Releasing the stream here keeps the settings file from staying locked after either a
            ' successful or a failed load.
            If (Not fs Is Nothing) Then fs.Close()
            fs = Nothing
            reader = Nothing

        End Try
    End Function

End Class
