Imports System.IO
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Messaging

''' <summary>
''' A server channel sink that puts the caller's IP address into the call context, as
''' "ClientIPAddress", then passes the message on to the next sink.
''' </summary>
Friend Class IpInjectorSink
    Implements IServerChannelSink

    ''' <summary>
    ''' Every call this sink receives is handed on to this sink.
    ''' </summary>
    Private _nextSink As IServerChannelSink

    Public Sub New(ByVal nextSink As IServerChannelSink)
        _nextSink = nextSink
    End Sub

    ''' <summary>
    ''' A new empty table is returned on each read, so nothing added to it is kept.
    ''' </summary>
    Public ReadOnly Property Properties() As IDictionary Implements IChannelSinkBase.Properties
        Get
            Return New Hashtable
        End Get
    End Property

    Public ReadOnly Property NextChannelSink() As IServerChannelSink Implements IServerChannelSink.NextChannelSink
        Get
            Return _nextSink
        End Get
    End Property

    Public Function ProcessMessage(ByVal sinkStack As IServerChannelSinkStack, ByVal requestMsg As IMessage, ByVal requestHeaders As ITransportHeaders, ByVal requestStream As Stream, ByRef responseMsg As IMessage, ByRef responseHeaders As ITransportHeaders, ByRef responseStream As Stream) As ServerProcessing Implements IServerChannelSink.ProcessMessage
        ' The channel puts the remote address in the transport headers under this key. When it is
        ' absent, the call context keeps whatever ClientIPAddress it already held.
        Dim oAddress As Object = requestHeaders(CommonTransportKeys.IPAddress)
        If oAddress IsNot Nothing Then CallContext.SetData("ClientIPAddress", oAddress.ToString())
        ' The address is set before the request is passed on, so it is present on this thread
        ' while the following sinks handle the request.
        Return _nextSink.ProcessMessage(sinkStack, requestMsg, requestHeaders, requestStream, responseMsg, responseHeaders, responseStream)
    End Function

    ''' <summary>
    ''' Asynchronous responses pass through unchanged.
    ''' </summary>
    Public Sub AsyncProcessResponse(ByVal sinkStack As IServerResponseChannelSinkStack, ByVal state As Object, ByVal msg As IMessage, ByVal headers As ITransportHeaders, ByVal stream As Stream) Implements IServerChannelSink.AsyncProcessResponse
        _nextSink.AsyncProcessResponse(sinkStack, state, msg, headers, stream)
    End Sub

    ''' <summary>
    ''' This sink supplies no response stream of its own.
    ''' </summary>
    Public Function GetResponseStream(ByVal sinkStack As IServerResponseChannelSinkStack, ByVal state As Object, ByVal msg As IMessage, ByVal headers As ITransportHeaders) As Stream Implements IServerChannelSink.GetResponseStream
        Return Nothing
    End Function

End Class
