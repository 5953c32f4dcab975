Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' frmSplash starts the program; it creates and shows frmMain, whose Load closes it, so the
    ''' program ends when all forms are closed.
    ''' </summary>
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterAllFormsClose
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.VisionMate96_SR.My.Forms.frmSplash
        End Sub

    End Class

End Namespace
