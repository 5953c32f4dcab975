' Relays commands from a TCPSession to the host program as this class's own events, and builds and
' sends the text replies. Most handlers just re-raise the matching session event with its
' arguments. The status handlers send their reply first and then raise the event. SendRack turns
' the rack grid in the shared oTCPSettings object into one text block. SendData wraps every reply
' with the configured prefix, acknowledgement and suffix before handing it to
' oSession.sendResponse. Errors in these methods are written to Trace and not rethrown.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Partial Public Class cTCPServer
    Inherits System.ComponentModel.StringConverter
    ''' <summary>
    ''' StopServer closes this socket only when it is set.
    ''' </summary>
    Private serverSocket As Socket
    Private sTempPrefix As String
    Private sTempSuffix As String

    ''' <summary>
    ''' Most Got... events are raised by the oSession handlers further down, which pass the
    ''' session's arguments through unchanged.
    ''' </summary>
    Public Event GotChangeProduct(ByVal iNumRows As Integer, ByVal inumcols As Integer)
    Public Event GotExportData(ByVal sGetDataNum As String)
    Public Event GotGetCurrentProduct()
    Public Event GotGetValidProducts()
    Public Event GotLastStatus()
    Public Event GotSendBarcode(ByVal sGetRackID As String)
    Public Event GotStartScan()
    Public Event GotSetRackID(ByVal sRackID As String)
    Public Event GotUnknownCommand(ByVal sCommand As String)
    Public Event ServerStarted(ByVal sIP As String, ByVal sPort As String)
    Public Event ServerStopped()
    Public Event GotHello()
    Public Event GotGetSetExpectedTubes(ByVal iExpTubes As Integer)
    Public Event GotGetReads()
    Public Event GotGetNoReads()
    Public Event GotGetNoTubes()
    Public Event GotGetStringStatus()
    Public Event GotGetDecodeTime()
    Public Event ClientConnected(ByVal sClientAddress As String)
    Public Event ReceiveCompleted() 'Used to alert to receive completed;
    Private serverThread As Thread
    ''' <summary>
    ''' WithEvents binds the Handles clauses below to whichever session this field holds. SendData
    ''' depends on it being set; if it is Nothing, the call fails and the error is only traced.
    ''' </summary>
    Private WithEvents oSession As TCPSession

    ''' <summary>
    ''' Each rack cell calls this again, so cells in one reply can carry different stamps if the
    ''' clock rolls over mid-build.
    ''' </summary>
    Private Function GetDate() As String
        Dim sDate As String
        sDate = Now.ToString(oTCPSettings.DateFormat)
        Return sDate
    End Function

    Private Function GetTime() As String
        Dim sTime As String
        sTime = Now.ToString(oTCPSettings.TimeFormat)
        Return sTime
    End Function

    ''' <summary>
    ''' Walks the whole sRackData grid and turns each cell into one entry. Each entry is built as
    ''' optional date, time, location and rack ID, then the cell value and an optional trailing
    ''' delimiter, using only the first character of Delimiter. The joined result is sent in a
    ''' single SendData call.
    ''' </summary>
    Public Sub SendRack() 'sends an entire rack of results
        Try
            Dim isData As Boolean = False
            Dim isPre As Boolean = False
            Dim sTempData As String = String.Empty

            With oTCPSettings
                Dim iRow As Integer = 0
                Dim iColumn As Integer = 0
                ' GetUpperBound gives the last index, so an 8-row by 12-column grid yields 7 and
                ' 11 and the loops run inclusively to them.
                Dim iUpperRow As Integer = .sRackData.GetUpperBound(0)
                Dim iUpperColumn As Integer = .sRackData.GetUpperBound(1)

                'Rows and columns start at 0 internally.
                Dim sDelimiter As String = .Delimiter.Substring(0, 1)

                ' An exact, case-sensitive match on "Row" puts the column loop outside, so entries
                ' run down column 0 first, then column 1. Any other value emits all of row 0
                ' first, then row 1.
                If .ResultsOrder = "Row" Then
                    For iColumn = 0 To iUpperColumn
                        For iRow = 0 To iUpperRow
                            Dim sTempData_Line As String = ""
                            If .AddDate Then
                                sTempData_Line &= GetDate() & sDelimiter
                            End If
                            If .AddTime Then
                                sTempData_Line &= GetTime() & sDelimiter
                            End If
                            If .SendLocations Then
                                ' The letter comes from the column index and the number from the
                                ' row index plus one, zero-padded below 10. For example, iColumn=1
                                ' and iRow=4 give "B05", and iColumn=0 and iRow=11 give "A12".
                                Dim sLocation As String = Chr(65 + iColumn)
                                If iRow < 9 Then
                                    sLocation &= "0"
                                End If
                                sLocation &= (iRow + 1).ToString
                                sTempData_Line &= sLocation & sDelimiter
                            End If
                            If .SendRackNameLine Then
                                sTempData_Line &= .sRackID & sDelimiter
                            End If
                            sTempData_Line &= .sRackData(iRow, iColumn)
                            ' Only this trailing delimiter separates one entry from the next. With
                            ' LineEnd off, a cell value runs straight into the next entry's first
                            ' field.
                            If .LineEnd Then
                                sTempData_Line &= sDelimiter
                            End If
                            sTempData &= sTempData_Line
                        Next
                    Next
                Else
                    For iRow = 0 To iUpperRow
                        For iColumn = 0 To iUpperColumn
                            Dim sTempData_Line As String = ""
                            If .AddDate Then
                                sTempData_Line &= GetDate() & sDelimiter
                            End If
                            If .AddTime Then
                                sTempData_Line &= GetTime() & sDelimiter
                            End If
                            If .SendLocations Then
                                Dim sLocation As String = Chr(65 + iColumn)
                                If iRow < 9 Then
                                    sLocation &= "0"
                                End If
                                sLocation &= (iRow + 1).ToString
                                sTempData_Line &= sLocation & sDelimiter
                            End If
                            If .SendRackNameLine Then
                                sTempData_Line &= .sRackID & sDelimiter
                            End If
                            sTempData_Line &= .sRackData(iRow, iColumn)
                            If .LineEnd Then
                                sTempData_Line &= sDelimiter
                            End If
                            sTempData &= sTempData_Line
                        Next
                    Next

                End If

                Dim sTempHeader As String = ""
                ' With echo on, the reply reads as the get-data command followed by the rack text,
                ' inside the frame that SendData adds.
                If .EchoCommands Then
                    sTempHeader = .cmdGetData
                End If
                SendData(sTempHeader & sTempData)
            End With
        Catch ex As Exception
            ' On any failure nothing is sent, because SendData is only reached after the whole
            ' block is built.
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The frame is always TempPrefix, cmdAck, the payload, then TempSuffix. These values are read
    ''' from oTCPSettings on every call, not from the private sTempPrefix and sTempSuffix fields.
    ''' </summary>
    Public Sub SendData(ByVal sData As String)
        Try
            With oTCPSettings
                sData = .TempPrefix & .cmdAck & sData & .TempSuffix
            End With
            oSession.sendResponse(sData)
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Public Sub StopServer()
        Try
            If Not serverSocket Is Nothing Then
                If Not oSession Is Nothing Then
                    ' The session is flagged to stop receiving before the socket is closed.
                    oSession.StopReceive = True
                End If
                serverSocket.Close()
            End If
            ' ServerStopped is raised even when there was no socket to close.
            RaiseEvent ServerStopped()
            GC.Collect()
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first IPv4 address listed for this host's name. Returns Nothing if the host has
    ''' none or the DNS lookup throws.
    ''' </summary>
    Private Function GetIPAddress() As IPAddress
        Try
            Dim AddressList() As IPAddress
            Dim y As Integer = 0
            Dim hostEntry As IPHostEntry
            Dim strComputerName As String = String.Empty
            Dim LocalAddress As IPAddress = Nothing
            strComputerName = Dns.GetHostName()
            hostEntry = Dns.GetHostEntry(strComputerName)
            AddressList = hostEntry.AddressList
            For y = 0 To AddressList.Length - 1
                If AddressList(y).AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    LocalAddress = AddressList(y)
                    Exit For
                End If
            Next
            Return LocalAddress
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
            Return Nothing
        End Try
    End Function

    Private Sub oSession_ClientConnected(ByVal sClientAddress As String) Handles oSession.ClientConnected
        RaiseEvent ClientConnected(sClientAddress)
    End Sub

    Private Sub oSession_GotChangeProduct(ByVal iNumRows As Integer, ByVal inumcols As Integer) Handles oSession.GotChangeProduct
        RaiseEvent GotChangeProduct(iNumRows, inumcols)
    End Sub

    Private Sub oSession_GotExportData(ByVal sGetDataNum As String) Handles oSession.GotExportData
        RaiseEvent GotExportData(sGetDataNum)
    End Sub

    Private Sub oSession_GotGetCurrentProduct() Handles oSession.GotGetCurrentProduct
        RaiseEvent GotGetCurrentProduct()
    End Sub

    Private Sub oSession_GotHello() Handles oSession.GotHello
        RaiseEvent GotHello()
    End Sub

    ''' <summary>
    ''' The status reply is sent before GotLastStatus is raised, so listeners see the event after
    ''' the client already has its answer.
    ''' </summary>
    Private Sub oSession_GotLastStatus() Handles oSession.GotLastStatus
        Dim sData As String = String.Empty
        With oTCPSettings
            If .EchoCommands Then
                sData = .cmdGetStatus
            End If
            sData &= oStatus.GetStatus
        End With

        SendData(sData)

        RaiseEvent GotLastStatus()
    End Sub

    Private Sub oSession_GotSendBarcode(ByVal sSetRackID As String) Handles oSession.GotSendBarcode
        RaiseEvent GotSendBarcode(sSetRackID)
    End Sub

    Private Sub oSession_GotSetRackID(ByVal sRackID As String) Handles oSession.GotSetRackID
        RaiseEvent GotSetRackID(sRackID)
    End Sub

    Private Sub oSession_GotStartScan() Handles oSession.GotStartScan
        RaiseEvent GotStartScan()
    End Sub

    Private Sub oSession_GotUnknownCommand(ByVal sCommand As String) Handles oSession.GotUnknownCommand
        RaiseEvent GotUnknownCommand(sCommand)
    End Sub

    Private Sub oSession_ReceiveCompleted() Handles oSession.ReceiveCompleted
        RaiseEvent ReceiveCompleted()
    End Sub

    Private Sub oSession_GotGetDecodeTime() Handles oSession.GotGetDecodeTime
        RaiseEvent GotGetDecodeTime()
    End Sub

    Private Sub oSession_GotGetNoReads() Handles oSession.GotGetNoReads
        RaiseEvent GotGetNoReads()
    End Sub

    Private Sub oSession_GotGetNoTubes() Handles oSession.GotGetNoTubes
        RaiseEvent GotGetNoTubes()
    End Sub


    Private Sub oSession_GotGetReads() Handles oSession.GotGetReads
        RaiseEvent GotGetReads()
    End Sub


    Private Sub oSession_GotGetSetExpectedTubes(ByVal iExpTubes As Integer) Handles oSession.GotGetSetExpectedTubes
        RaiseEvent GotGetSetExpectedTubes(iExpTubes)
    End Sub

    ''' <summary>
    ''' Like the last-status handler, this replies with the optionally echoed command plus
    ''' oStatus.StringStatus before raising the event.
    ''' </summary>
    Private Sub oSession_GotGetStringStatus() Handles oSession.GotGetStringStatus
        Dim sData As String = String.Empty
        With oTCPSettings
            If .EchoCommands Then
                sData = .cmdGetStringStatus
            End If
        End With
        sData &= oStatus.StringStatus
        SendData(sData)
        RaiseEvent GotGetStringStatus()
    End Sub


End Class
