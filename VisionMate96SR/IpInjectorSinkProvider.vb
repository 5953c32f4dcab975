Imports System
Imports System.Collections
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
''' <summary>
''' Creates our server sink and is responsible for connecting it to
''' the downstream formatter and transport sinks.
''' </summary>
Friend Class IpInjectorSinkProvider
    Implements IServerChannelSinkProvider

    ''' <summary>
    ''' Filled through Next when the channel builds its provider chain. CreateSink uses it without a
    ''' check, so it must be set before CreateSink runs.
    ''' </summary>
    Private _nextProvider As IServerChannelSinkProvider

    '/// <summary>
    '/// Bare bones constructor.
    '/// </summary>
    Public Sub New()
    End Sub

    '/// <summary>
    '/// This constructor is automatically called by the framework when
    '/// wiring everything up using a configuration file. It is certainly
    '/// not absolutely necessary to have it present, but it is useful 
    '/// when you want to pass information to your sink provider via
    '/// the config file.
    '/// </summary>
    Public Sub New(ByVal properties As IDictionary, ByVal providerData As ICollection)
    End Sub

    '/// <summary>
    '/// Creates our server sink and attaches it to the next sink(s) down
    '/// the chain.
    '/// </summary>
    '/// <param name="channel"></param>
    '/// <returns></returns>
    Public Function CreateSink(ByVal channel As IChannelReceiver) As System.Runtime.Remoting.Channels.IServerChannelSink Implements IServerChannelSinkProvider.CreateSink
        ' Set the next sink in the chain. This will call 
        ' CreateSink(~) on our next sink provider, which 
        ' will eventually climb the chain and call CreateSink(~)
        ' on the formatter sink provider. This will give us our formatter
        ' server sink. The formatter server sink will call 
        ' CreateSink(~) on any provider below it (like the transport
        ' sink provider) until there are no more providers in the chain.
        Dim nextSink As IServerChannelSink = _nextProvider.CreateSink(channel)

        ' Create our server sink and attach it to the next server sink.
        Return New IpInjectorSink(nextSink)
    End Function

    '/// <summary>
    '/// Gets or sets the next sink in the chain.
    '/// </summary>
    Public Property [Next]() As IServerChannelSinkProvider Implements IServerChannelSinkProvider.Next
        Get
            ' The provider below this one; the formatter and transport sinks are reached through
            ' it.
            Return _nextProvider
        End Get
        Set(ByVal Value As IServerChannelSinkProvider)
            ' Replacing this changes the chain below. CreateSink uses whatever value it holds at
            ' the time it is called.
            _nextProvider = Value
        End Set
    End Property

    '/// <summary>
    '/// Only set if used in a tree. Otherwise this is just
    '/// ignored.
    '/// </summary>
    Public Sub GetChannelData(ByVal channelData As IChannelDataStore) Implements IServerChannelSinkProvider.GetChannelData
    End Sub
End Class
