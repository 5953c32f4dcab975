Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's string resources: the scanner button manager's ini templates, in which
    ''' [Target_Folder] and [Target_App] are replaced when they are written.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("VisionMate96_SR.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property data() As String
            Get
                Return ResourceManager.GetString("data")
            End Get
        End Property

        Friend ReadOnly Property data1() As String
            Get
                Return ResourceManager.GetString("data1")
            End Get
        End Property

        Friend ReadOnly Property data2() As String
            Get
                Return ResourceManager.GetString("data2")
            End Get
        End Property

        Friend ReadOnly Property scanData() As String
            Get
                Return ResourceManager.GetString("scanData")
            End Get
        End Property

    End Module

End Namespace
