Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Public Class TCPSession
    Private serverSocket As Socket
    Private clientSocket As Socket

    Private ClientThread As Thread
    Event GotChangeProduct(ByVal iNumRows As Integer, ByVal inumcols As Integer)
    Event GotExportData(ByVal sGetDataNum As String)
    Event GotGetCurrentProduct()
    Event GotLastErrorMessage()
    Event GotLastStatus()
    Event GotSendBarcode(ByVal sGetRackID As String)
    Event GotStartScan()
    Event GotSetRackID(ByVal sRackID As String)
    Event GotUnknownCommand(ByVal sCommand As String)
    Event GotGetSetExpectedTubes(ByVal iExpTubes As Integer)
    Event GotGetReads()
    Event GotGetNoReads()
    Event GotGetNoTubes()
    Event GotGetStringStatus()
    Event GotGetDecodeTime()
    Event GotHello()
    Event ClientConnected(ByVal sClientAddress As String)
    Event ReceiveCompleted()
    Public Sub New(ByVal serverSocket As Socket)
        Me.serverSocket = serverSocket
    End Sub
    Public StopReceive As Boolean = False
    ''' <summary>
    ''' This is the Delegate that will process the commands.
    ''' </summary>
    ''' <param name="sCommand">Command to process</param>
    ''' <remarks></remarks>
    Public Delegate Sub ProcessCommandDelegate(ByVal sCommand As String)
    ''' <summary>
    ''' Accepts client connections and starts a new background thread running ProcessRequest for each one.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessThread()

        Do
            Try
                'create a new connection with a client and start processing requests and replies
                Try
                    'this is a blocking call and the thread will hang until a connection is accepted
                    Dim oNewClient As Socket = serverSocket.Accept()
                    ' The client before is let go first: its receive loop ends and closes its socket.
                    StopReceive = True
                    If ClientThread IsNot Nothing Then ClientThread.Join()
                    clientSocket = oNewClient
                    'split the remote and local endpoints to store the information of the various end playes
                    Dim remoteEndpoint As IPEndPoint = DirectCast(clientSocket.RemoteEndPoint, IPEndPoint)
                    Dim localEndpoint As IPEndPoint = DirectCast(serverSocket.LocalEndPoint, IPEndPoint)

                    RaiseEvent ClientConnected(remoteEndpoint.Address.ToString)
                    ' StopReceive is reset so that the new client's receive loop runs.
                    StopReceive = False
                    ClientThread = New Thread(New ThreadStart(AddressOf ProcessRequest))
                    ' A background thread does not keep the process alive when the application
                    ' exits.
                    ClientThread.IsBackground = True
                    ClientThread.Start()


                Catch ex As Exception
                    System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
                    ' Any failure to accept ends the loop, and no further clients are accepted
                    ' after that.
                    Exit Do
                End Try
            Finally
            End Try


        Loop

    End Sub


    Protected Sub ProcessRequest()
        Dim sBuffered As String = Nothing
        Dim sTotalBufferedData As String = String.Empty
        Try


            While StopReceive = False

                If clientSocket.Poll(1, SelectMode.SelectRead) Then


                    Dim size As Integer = clientSocket.Available
                    If size <> 0 Then
                        ' New Byte(size) allocates size + 1 bytes; a byte that arrives after Available
                        ' was read lands in the last one, so the decode takes every byte received.
                        Dim buffer As Byte() = New Byte(size) {}
                        Dim res As IAsyncResult = clientSocket.BeginReceive(buffer, 0, buffer.Length, SocketFlags.None, Nothing, Nothing)


                        Dim success As Boolean = res.AsyncWaitHandle.WaitOne()
                        'start an async read of the server
                        If success Then 'if we got some data lets process it
                            sBuffered = Encoding.ASCII.GetString(buffer, 0, clientSocket.EndReceive(res))

                            'Convert the byte stream into a string
                            sBuffered = sBuffered.Trim(Char.ConvertFromUtf32(0))
                            sTotalBufferedData = sTotalBufferedData & sBuffered

                            ' Each command ends in a carriage return. Every complete command
                            ' is trimmed and passed on in turn; the text after the last one
                            ' stays buffered for the next read.
                            Do While (InStr(sTotalBufferedData, Chr(13)))
                                Dim oprocess As New ProcessCommandDelegate(AddressOf ProcessCommand)
                                ' Invoke runs synchronously on this socket thread, so every Got
                                ' event handler runs here and not on the UI thread. Windows Forms
                                ' handlers must marshal to the form themselves.
                                oprocess.Invoke(sTotalBufferedData.Substring(0, InStr(sTotalBufferedData, Chr(13)) - 1).Trim)
                                oprocess = Nothing
                                sTotalBufferedData = sTotalBufferedData.Substring(InStr(sTotalBufferedData, Chr(13)))
                            Loop
                        End If
                    Else
                        ' Poll reports readable with no bytes available once the host has closed
                        ' the connection, so this ends the receive loop for that client.
                        StopReceive = True

                    End If
                End If
            End While
            clientSocket.Close()

        Catch ex As Exception

            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod().Name & Now.ToString & " Error is: " & ex.ToString)

            Try

                If Not clientSocket Is Nothing Then
                    If clientSocket.Connected Then

                        Try
                            clientSocket.Disconnect(True)
                        Catch exp1 As Exception
                            System.Diagnostics.Trace.TraceError("socket disconnect error" & exp1.ToString)

                        End Try

                        Try
                            clientSocket.Close()
                        Catch exp1 As Exception
                            System.Diagnostics.Trace.TraceError("socket close error" & exp1.ToString)

                        End Try

                        Try
                            clientSocket = Nothing
                            GC.Collect()
                        Catch exp1 As Exception
                            System.Diagnostics.Trace.TraceError("socket nothing error" & exp1.ToString)

                        End Try
                        GC.Collect()
                    End If
                End If

            Catch ex1 As Exception
                System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod().Name & Now.ToString & " Error is: " & ex.ToString)

            End Try

        End Try


    End Sub


    ''' <summary>
    ''' This sub processes the Command
    ''' </summary>
    ''' <param name="scommand"></param>
    ''' <remarks></remarks>
    Private Sub ProcessCommand(ByVal scommand As String)
        Try
            With oTCPSettings
                If scommand.Length > 0 Then
                    ' Commands are keyed by their first character, except the word hello. The rest of the text is an
                    ' argument.
                    Select Case If(scommand.ToLower = "hello", scommand, scommand.Substring(0, 1))
                        Case "HELLO"
                            RaiseEvent GotHello()
                        Case "hello"
                            RaiseEvent GotHello()
                        Case .cmdStartScan
                            RaiseEvent GotStartScan()
                        Case .cmdGetRackID
                            ' The rack ID passed on is everything after the command letter, and it
                            ' may be empty.
                            RaiseEvent GotSendBarcode(scommand.Substring(1, scommand.Length - 1))
                        Case .cmdSetRackID
                            RaiseEvent GotSetRackID(scommand.Substring(1, scommand.Length - 1))
                        Case .cmdChangeProduct
                            Dim sDimentions As String = scommand.Substring(1, scommand.Length - 1)
                            Dim bValidDimentions As Boolean = True
                            Dim inumrows As Integer = 0
                            Dim inumcols As Integer = 0
                            ' The dimensions must be exactly four digits, two for rows and two for
                            ' columns. For example, 0812 gives 8 rows and 12 columns. Any other
                            ' form raises no event at all.
                            If sDimentions.Length = 4 Then
                                'Check Rows
                                If IsNumeric(sDimentions.Substring(0, 2)) Then
                                    inumrows = sDimentions.Substring(0, 2)
                                Else
                                    bValidDimentions = False
                                End If
                                'check Columns
                                If IsNumeric(sDimentions.Substring(2, 2)) Then
                                    inumcols = sDimentions.Substring(2, 2)
                                Else
                                    bValidDimentions = False
                                End If
                            Else
                                bValidDimentions = False
                            End If

                            If bValidDimentions Then
                                RaiseEvent GotChangeProduct(inumrows, inumcols)
                            End If

                        Case .cmdGetData
                            ' Unlike the rack ID commands, the full command is passed here,
                            ' including its first letter.
                            RaiseEvent GotExportData(scommand)
                        Case .cmdGetCurrentProduct
                            RaiseEvent GotGetCurrentProduct()
                        Case .cmdGetStatus
                            RaiseEvent GotLastStatus()
                        Case .cmdGetReads
                            RaiseEvent GotGetReads()
                        Case .cmdGetNoReads
                            RaiseEvent GotGetNoReads()
                        Case .cmdGetNoTubes
                            RaiseEvent GotGetNoTubes()
                        Case .cmdGetSetExpectedTubes
                            ' Exactly one command letter plus two digits passes that number. For
                            ' example, a letter followed by 96 passes 96. Two non-numeric
                            ' characters raise nothing, and any other length passes -1.
                            If scommand.Length = 3 Then 'Then this is going to be a get
                                If IsNumeric(scommand.Substring(1, 2)) Then
                                    RaiseEvent GotGetSetExpectedTubes(scommand.Substring(1, 2))
                                End If
                            Else
                                RaiseEvent GotGetSetExpectedTubes(-1)
                            End If
                        Case .cmdGetStringStatus
                            RaiseEvent GotGetStringStatus()
                        Case .cmdGetDecodeTime
                            RaiseEvent GotGetDecodeTime()
                        Case Else
                            RaiseEvent GotUnknownCommand(scommand)
                    End Select
                Else
                    RaiseEvent GotUnknownCommand(scommand)
                End If
            End With
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' This Sub will sent a respose back to the client
    ''' </summary>
    ''' <param name="sResponse"></param>
    ''' <remarks></remarks>
    Public Sub sendResponse(ByVal sResponse As String)
        Try
            ' Replies are encoded with the system default code page, while received commands are
            ' decoded as ASCII.
            Dim data As Byte() = Encoding.Default.GetBytes(sResponse)
            clientSocket.Send(data, 0, data.Length, 0)

        Catch ex As Exception

            System.Diagnostics.Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod().ToString & " Error is: " & ex.Message)

            If Not clientSocket Is Nothing Then
                ' After a failed send the socket is closed, so later replies to this client fail
                ' as well.
                If clientSocket.Connected Then clientSocket.Close()
            End If
        End Try
    End Sub
End Class
