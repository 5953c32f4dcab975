Imports System.ComponentModel
Imports System.IO.Ports

''' <summary>
''' Sends each rack to a serial port, one line per location.
''' </summary>
Public Class cCOMPort

    ''' <summary>
    ''' One SerialPort is reused for every open. OpenPort copies the fields below into it each time.
    ''' </summary>
    Private WithEvents oPort As New SerialPort
    Private sPortName As String = "COM1"
    Private iBaudRate As Integer = 9600
    Private sParity As String = "None"
    Private iDataBits As Integer = 8
    Private sStopBits As String = "One"
    Private sRackID As String = String.Empty
    Private sRackData(,) As String = Nothing

    <Category("Port Settings")> _
    <Description("Name of the serial port, e.g. COM1")> _
    <DisplayName("Port name")> _
    Public Property PortName() As String
        Get
            Return sPortName
        End Get
        Set(ByVal Value As String)
            sPortName = Value
        End Set
    End Property

    <Category("Port Settings")> _
    <DisplayName("Baud rate")> _
    Public Property BaudRate() As Integer
        Get
            Return iBaudRate
        End Get
        Set(ByVal Value As Integer)
            ' Zero or negative rates are ignored, and the previous rate is kept.
            If Value > 0 Then iBaudRate = Value
        End Set
    End Property

    <Category("Port Settings")> _
    <Description("None, Odd, Even, Mark or Space")> _
    Public Property Parity() As String
        Get
            Return sParity
        End Get
        Set(ByVal Value As String)
            ' Parity and StopBits are stored as text without checks. OpenPort parses them with a
            ' case-sensitive Enum.Parse, so odd fails where Odd works.
            sParity = Value
        End Set
    End Property

    <Category("Port Settings")> _
    <DisplayName("Data bits")> _
    Public Property DataBits() As Integer
        Get
            Return iDataBits
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 5 to 8 are ignored. For example, 9 keeps the current count.
            If Value >= 5 And Value <= 8 Then iDataBits = Value
        End Set
    End Property

    <Category("Port Settings")> _
    <Description("One, OnePointFive or Two")> _
    <DisplayName("Stop bits")> _
    Public Property StopBits() As String
        Get
            Return sStopBits
        End Get
        Set(ByVal Value As String)
            sStopBits = Value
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

    Public Sub OpenPort()
        Try
            ' Closing first lets changed settings take effect on the next open.
            If oPort.IsOpen Then oPort.Close()
            oPort.PortName = sPortName
            oPort.BaudRate = iBaudRate
            oPort.Parity = CType([Enum].Parse(GetType(Parity), sParity), Parity)
            oPort.DataBits = iDataBits
            oPort.StopBits = CType([Enum].Parse(GetType(StopBits), sStopBits), StopBits)
            oPort.Open()
        Catch ex As Exception
            ' Any failure, including a bad port name or unparsable parity or stop-bit text, is
            ' logged and shown. The port is left closed.
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            MessageBox.Show("Failed to open port " & sPortName & ": " & ex.Message, "Serial Port", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Public Sub ClosePort()
        Try
            If oPort.IsOpen Then oPort.Close()
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the rack ID line, then "A01,code" and so on, row by row; RackData is indexed
    ''' (column, row) with row A last, as the other exports read it.
    ''' </summary>
    Public Sub SendRack()
        Try
            ' If this open fails, the Write below throws on the closed port, and a second error
            ' box follows.
            If Not oPort.IsOpen Then OpenPort()
            oPort.Write(sRackID & vbCrLf)
            ' With RackData never set, this throws after the rack ID line has already been sent.
            For iRow As Integer = 0 To sRackData.GetUpperBound(1)
                For iCol As Integer = 0 To sRackData.GetUpperBound(0)
                    ' For a 12 by 8 rack, row A (iRow 0) reads sRackData(iCol, 7) and row H reads
                    ' sRackData(iCol, 0). Column index 0 prints as 01, so the first location line
                    ' is A01 followed by its code.
                    oPort.Write(Chr(65 + iRow) & (iCol + 1).ToString("00") & "," & sRackData(iCol, sRackData.GetUpperBound(1) - iRow) & vbCrLf)
                Next
            Next
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            MessageBox.Show("Failed to send the rack to port " & sPortName & ": " & ex.Message, "Serial Port", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class
