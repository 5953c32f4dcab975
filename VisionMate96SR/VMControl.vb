Namespace Global.IVMControl

    ''' <summary>
    ''' What a remoting client and the program share: the program's state flags and the LibCalled
    ''' event that carries a client's message to every listener.
    ''' </summary>
    Public Interface IVMControl
        Property pUILoaded() As Boolean
        Property pEnabled() As Boolean
        Property pVisible() As Boolean
        Property pDisconnecting() As Boolean
        Property pUIClosing() As Boolean
        ''' <summary>
        ''' The decoded rack, laid out for the client after each decode.
        ''' </summary>
        Property p1DData() As String()
        Property p2DData() As String(,)
        Event LibCalled(ByVal message As String)
        Sub SendMessage(ByVal message As String)
    End Interface

End Namespace

Namespace Global.VMControl

    ''' <summary>
    ''' The remoting singleton "VMHS" that serves IVMControl.
    ''' </summary>
    Public Class VMControl
        Inherits MarshalByRefObject
        Implements IVMControl.IVMControl

        Public Event LibCalled(ByVal message As String) Implements IVMControl.IVMControl.LibCalled

        Public Property pUILoaded As Boolean Implements IVMControl.IVMControl.pUILoaded
        Public Property pEnabled As Boolean Implements IVMControl.IVMControl.pEnabled
        Public Property pVisible As Boolean Implements IVMControl.IVMControl.pVisible
        Public Property pDisconnecting As Boolean Implements IVMControl.IVMControl.pDisconnecting
        Public Property pUIClosing As Boolean Implements IVMControl.IVMControl.pUIClosing
        Public Property p1DData As String() Implements IVMControl.IVMControl.p1DData
        Public Property p2DData As String(,) Implements IVMControl.IVMControl.p2DData

        Public Sub SendMessage(ByVal message As String) Implements IVMControl.IVMControl.SendMessage
            RaiseEvent LibCalled(message)
        End Sub

        ''' <summary>
        ''' The singleton lives as long as the program.
        ''' </summary>
        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function

    End Class

End Namespace
