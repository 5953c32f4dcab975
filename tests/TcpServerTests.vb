Imports System.Net.Sockets
Imports System.Text

Public Class TcpServerTests

    ''' <summary>
    ''' The fixed port the server is set to; both clients connect to it on 127.0.0.1.
    ''' </summary>
    Private Const Port As Integer = 18123

    ''' <summary>Sends one command ending in a carriage return and returns what comes back.</summary>
    Private Shared Function Ask(ByVal oStream As NetworkStream, ByVal sCommand As String) As String
        ' Each command goes out as plain ASCII, ended by a carriage return.
        Dim aCommand() As Byte = Encoding.ASCII.GetBytes(sCommand & vbCr)
        oStream.Write(aCommand, 0, aCommand.Length)
        Dim dtEnd As Date = Now.AddSeconds(5)
        ' Polls every 50 ms for up to 5 seconds for the first byte; if no reply comes in that
        ' time, the function returns an empty string.
        Do Until oStream.DataAvailable OrElse Now > dtEnd
            Threading.Thread.Sleep(50)
        Loop
        ' The extra 300 ms lets the rest of a reply arrive before what is there gets read.
        Threading.Thread.Sleep(300)
        Dim sReply As New StringBuilder
        Dim aBuffer(4095) As Byte
        Do While oStream.DataAvailable
            sReply.Append(Encoding.ASCII.GetString(aBuffer, 0, oStream.Read(aBuffer, 0, aBuffer.Length)))
        Loop
        Return sReply.ToString()
    End Function

    <Fact>
    Public Sub ServerOnLoopbackAnswersCommandsAndSendsTheScannedRack()
        Dim aCodes(,) As String = RackCodes(6, 4, "T")
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            ProgramHost.BeginBehindHardwareCheck(oMain, MakeBed(aCodes, New RectangleF(0.87, 1.29, 2.84, 4.25)))
            oMain.Invoke(Sub()
                             oMain.cboRackSize1.SelectedIndex = 0
                             oMain.mnuTCPIPConfig.Checked = True
                             oMain.pgTCPIP.SelectedObject.IPAddressMode = "Loopback Address"
                             oMain.pgTCPIP.SelectedObject.PortNumber = Port
                             oMain.mnuTCPIPEnable.Checked = True
                         End Sub)
            ' The port appearing on the label marks the server as started.
            ProgramHost.WaitUntil(oMain, Function() oMain.lblIPPort.Text = Port.ToString)
            Assert.Equal("127.0.0.1", CStr(oMain.Invoke(Function() oMain.lblIPAddress.Text)))
            Using oClient As New TcpClient("127.0.0.1", Port)
                Dim oStream As NetworkStream = oClient.GetStream()
                Assert.Equal("OK", Ask(oStream, "hello"))
                Assert.Equal("OKC0812", Ask(oStream, "C"))
                ' P changes the product, and C then reports the code that was given.
                Assert.Equal("OKP", Ask(oStream, "P0406"))
                Assert.Equal("OKC0406", Ask(oStream, "C"))
                ' A malformed product gets no reply, so Ask waits its full 5 seconds, and C still
                ' shows the old product.
                Assert.Equal("", Ask(oStream, "P04x6"))
                Assert.Equal("OKC0406", Ask(oStream, "C"))
                Assert.Equal("OKA24", Ask(oStream, "A"))
                Assert.Equal("OKI", Ask(oStream, "Irack-9"))
                Assert.Equal("OKBrack-9", Ask(oStream, "B"))
                ' An unknown letter is echoed back after OK?.
                Assert.Equal("OK?Z", Ask(oStream, "Z"))
                oMain.Invoke(Sub() oMain.mnuRackIDTCPIP.PerformClick())
                Assert.Equal("OKS", Ask(oStream, "S"))
                ' S starts a scan, and the wait lets it finish before F and D ask for results.
                ProgramHost.WaitUntil(oMain, Function() CStr(oMain.dgResults1.Rows(0).Cells("colData1").Value) = "24", 60000)
                ' F gives the same 24 that the results grid showed.
                Assert.Equal("OKF24", Ask(oStream, "F"))
                Assert.Equal("OKG0", Ask(oStream, "G"))
                Assert.Equal("OKJReady", Ask(oStream, "J"))
                Dim sData As String = Ask(oStream, "D")
                Assert.StartsWith("OKD", sData)
                ' D carries the rack data, and T53, the last tube's code, shows that the last tube
                ' is included.
                Assert.Contains("T53", sData)
                ' A second client takes over; its command comes as a terminal types it, the
                ' carriage return after the letter.
                Using oSecond As New TcpClient("127.0.0.1", Port)
                    oSecond.GetStream().Write(Encoding.ASCII.GetBytes("C"), 0, 1)
                    Threading.Thread.Sleep(300)
                    ' The empty command sends only the carriage return, and the reply shows the
                    ' product set by the first client is kept.
                    Assert.Equal("OKC0406", Ask(oSecond.GetStream(), ""))
                End Using
            End Using
            Dim sLog As String = CStr(oMain.Invoke(Function() oMain.txtTCPLog.Text))
            Assert.Contains("Server Started", sLog)
            Assert.Contains("Command: Change Product", sLog)
            Assert.Contains("Unknown Command:'Z'", sLog)
            oMain.Invoke(Sub() oMain.mnuTCPIPEnable.Checked = False)
        End Using
    End Sub

End Class
