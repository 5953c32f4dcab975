' Holds the form-level state for frmMain: flags for scanning, zooming, decoding, TCP and shutdown,
' plus one instance of each output helper class. All of these fields are created when the form is
' constructed. Fields declared WithEvents let methods with Handles clauses on them receive those
' objects' events.
Partial Public Class frmMain

#Region " Event Handlers "

#Region " Form Main "

    Private blScanCancelled As Boolean = False

    ''' <summary>
    ''' VB runs the field initializers first, so every New helper object here already exists when
    ''' InitializeComponent is called. Form controls exist only after that call, so nothing that
    ''' runs earlier can touch them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#End Region

#Region " Variables "

    'Global Variables
    Dim blNeedToUnLoad As Boolean = False

    'Local Variables
    Dim oCustRack As New cCustomRack
    Dim sImageName As String = String.Empty
    Dim blLoaded As Boolean = False
    Dim blZoomLoaded As Boolean = False
    Dim blCancelZoom As Boolean = False
    Dim blcancelZoomExport As Boolean = False
    Dim blSkipZoom As Boolean = False
    Dim blZoomCodeDone As Boolean = False
    Dim iTryCount As Integer = 0
    Dim WithEvents BS As New BuildString
    Dim iIPExpTubes As Integer = 0
    ''' <summary>
    ''' sWidthR1 is a Single despite its prefix, so fractional values assigned to it are kept.
    ''' </summary>
    Dim sWidthR1 As Single = 0
    Dim iState As Integer = 0
    ''' <summary>
    ''' Public, so code outside the form can read or set it. The Dim fields default to Private
    ''' inside a class.
    ''' </summary>
    Public blSettingScanArea As Boolean = False

    'Current Rack
    Friend oCurrentRack As New cRack
#Region " Finding Rack ID "
    Dim blFindingRack As Boolean = False
#End Region

    'Output Files
    Dim iCentreX As Integer = 0
    Dim iCentreY As Integer = 0

    'Scanner
    Dim blNoScanner As Boolean = True

#Region " Output File Variables "

    Dim oCSVControl As New cCSV
    Dim oVMCSV As New cVMCSV
    Dim oXML As New cXML
    Dim oXL As New cXL
    Dim oCOM As New cCOMPort
    Dim oODBC As New cODBCConnection

    ''' <summary>
    ''' Because it is WithEvents, assigning a new cTCPServer to this field moves any Handles
    ''' bindings to the new instance.
    ''' </summary>
    Dim WithEvents oTCPServer As New cTCPServer
    Dim sTCPMessage As String = String.Empty
    Dim sIPAddress As String = String.Empty
    Dim sIPPort As String = String.Empty
    Dim sIPRackID As String = String.Empty
    Dim iIPRows As Integer = 0
    Dim iIPCols As Integer = 0
    Dim blTCPStart As Boolean = False
    Dim blTCPGetData As Boolean = False
    Dim blAskForRackID As Boolean = False

#End Region

    'Zoom
    Dim blZooming As Boolean = False
    Dim iMaxCurrentRack As Integer = 1

    'Threaded Decoding
    Dim WithEvents oCallback As New cCallback
    Private WithEvents oCallbackZoom As New cCallbackZoom
    Dim blDecoding As Boolean = False

    'Classes
    Dim WithEvents fClose As New frmClose
    Dim WithEvents oResults1 As New cResults

    Dim WithEvents fSetScanArea As New frmSetScanArea

    'Zooming and Scanning
    Dim blImageAcquired As Boolean = False
    Dim blRemotingStart As Boolean = False
    Dim blRemotingShutdown As Boolean = False
    ''' <summary>
    ''' iMaxWidth, iMaxHeight and iMinLeft are Single, not Integer, despite their prefix.
    ''' </summary>
    Dim iMaxWidth As Single = 0
    Dim iMaxHeight As Single = 0
    Dim iMinLeft As Single = 0
    Dim blEnableExpdTubes As Boolean = False
    Dim blButtonsRackStart As Boolean = False
    Dim blButtonsTubeStart As Boolean = False
    Dim iXOrig As Integer = 0
    Dim iYOrig As Integer = 0
    Dim iWidthOrig As Integer = 0
    Dim iHeightOrig As Integer = 0
    Dim blFinished As Boolean = False

    Dim dZoomT As Double = -0.1
    ''' <summary>
    ''' iZoomRad and iZoomRadMax are Double despite their prefix. The radius starts at 0, with 25 as
    ''' its maximum.
    ''' </summary>
    Dim iZoomRad As Double = 0
    Dim iZoomRadMax As Double = 25
    Dim blZoomExpanding As Boolean = True

    'ListViewItem

#End Region

End Class
