Imports System.Net
Imports System.Net.Sockets

Partial Public Class cTCPServer

    ''' <summary>
    ''' The server thread: listens on the address that IPAddressMode chooses and PortNumber, raises
    ''' ServerStarted and runs the session's accept loop until StopServer closes the socket.
    ''' </summary>
    Public Sub Main()
        Try
            Dim oAddress As IPAddress
            Select Case oTCPSettings.IPAddressMode
                Case "Loopback Address"
                    oAddress = IPAddress.Loopback
                Case "User Defined Address"
                    oAddress = IPAddress.Parse(oTCPSettings.UserIP)
                Case Else
                    oAddress = GetIPAddress()
            End Select
            serverSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            serverSocket.Bind(New IPEndPoint(oAddress, oTCPSettings.PortNumber))
            serverSocket.Listen(1)
            oSession = New TCPSession(serverSocket)
            RaiseEvent ServerStarted(oAddress.ToString, oTCPSettings.PortNumber.ToString)
            oSession.ProcessThread()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

End Class
