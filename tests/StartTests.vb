''' <summary>
''' Starts the program normally and expects the dongle error and then the login form, with scanning
''' disabled and the splash gone.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartShowsHardwareErrorThenLogin()
        Using oHost As New ProgramHost
            Dim oLogin As frmLogin = oHost.WaitForm(Of frmLogin)()
            Dim oMain As frmMain = Application.OpenForms.OfType(Of frmMain).Single()
            Assert.Contains(oHost.Messages, Function(s) s.Contains("The DONGLE is not installed."))
            Assert.False(CBool(oMain.Invoke(Function() oMain.btnScan.Enabled)))
            Assert.Empty(Application.OpenForms.OfType(Of frmSplash))
        End Using
    End Sub

End Class
