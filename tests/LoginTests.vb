''' <summary>
''' Tests user management and login against the running program and cUserXML. In an admin session a
''' user is added on the Users tab, where an attempt with an empty user name must report "User Name
''' cannot be empty". The test then logs out and logs in as that user. LogIn is expected to return
''' Nothing for an accepted login and something else for a wrong password. A plain user should get
''' no menu strip and only the rack and results tabs, while logging back in as Admin brings back the
''' menus and the Users tab. Form state is always read through Invoke, while log-outs are posted
''' with BeginInvoke so the test thread can answer the login prompt. CheckLogin is expected to give
''' 1 for an admin, 0 for a plain user and -1 for a wrong password or unknown name, and the
''' users-file test expects ReadUsers to fail while Users.xml is missing, then reads back a written
''' user whose arrays end in Nothing entries.
''' </summary>
Public Class LoginTests

    Private Shared Function TabNames(ByVal oMain As frmMain) As String()
        Return CType(oMain.Invoke(Function() oMain.tabControl1.TabPages.Cast(Of TabPage).Select(Function(t) t.Name).ToArray()), String())
    End Function

    <Fact>
    Public Sub AdminAddsUsersThenPlainUserLogsInWithoutMenus()
        Using oHost As New ProgramHost
            Dim oMain As frmMain = oHost.StartAsAdmin()
            oMain.Invoke(Sub()
                             Assert.Equal("VisionMate Admin", oMain.lblUser.Text)
                             Assert.True(oMain.MenuStrip1.Visible)
                             oMain.mnuShowUsers.PerformClick()
                             Assert.Equal("Admin", oMain.ListView1.Items(0).SubItems(2).Text)
                             oMain.mnuUsers.Show(oMain.ListView1, Point.Empty)
                             oMain.mnuUsers.Close()
                             oMain.btnAddAsNew.PerformClick()
                             oMain.txtFirstName.Text = "Ann"
                             oMain.txtLastName.Text = "Lab"
                             oMain.txtUserName.Text = "ann"
                             oMain.txtPassword.Text = "pw1"
                             oMain.btnAddAsNew.PerformClick()
                             oMain.btnSave.PerformClick()
                         End Sub)
            Assert.Contains("User Name cannot be empty", oHost.Messages)
            oMain.BeginInvoke(Sub() oMain.btnLogOut.PerformClick())
            Assert.NotNull(oHost.LogIn("ann", "wrong"))
            Assert.Contains(oHost.Messages, Function(s) s.Contains("not correct"))
            Assert.Null(oHost.LogIn("ann", "pw1"))
            ProgramHost.WaitUntil(oMain, Function() oMain.lblUser.Text = "Ann Lab")
            Assert.False(CBool(oMain.Invoke(Function() oMain.MenuStrip1.Visible)))
            Assert.Equal(New String() {"TabRack1", "tabResults"}, TabNames(oMain))
            oMain.BeginInvoke(Sub() oMain.btnLogOut.PerformClick())
            Assert.Null(oHost.LogIn("Admin", "Brimerel"))
            ProgramHost.WaitUntil(oMain, Function() oMain.MenuStrip1.Visible)
            Assert.Contains("tabUsers", TabNames(oMain))
        End Using
    End Sub

    <Fact>
    Public Sub CheckLoginGivesLevelsAndRefusesWrongPasswordsAndUnknownUsers()
        Dim oUsers As New cUserXML With {.FirstNames = {"A", "B"}, .LastNames = {"X", "Y"}, .UserNames = {"adm", "usr"}, .UserLevels = {"True", "False"}, .Passwords = {"p1", "p2"}}
        Assert.Equal(1, oUsers.CheckLogin("adm", "p1"))
        Assert.Equal(0, oUsers.CheckLogin("usr", "p2"))
        Assert.Equal(-1, oUsers.CheckLogin("usr", "p1"))
        Assert.Equal(-1, oUsers.CheckLogin("nobody", "p1"))
    End Sub

    <Fact>
    Public Sub UsersFileRoundTripsAndIsMissingAtFirst()
        Dim sFile As String = modGlobal.sConfigFolder & "\Users.xml"
        IO.Directory.CreateDirectory(modGlobal.sConfigFolder)
        IO.File.Delete(sFile)
        Dim oUsers As New cUserXML
        Assert.False(oUsers.ReadUsers())
        oUsers = New cUserXML With {.FirstNames = {"Ann", Nothing}, .LastNames = {"Lab", Nothing}, .UserNames = {"ann", Nothing}, .UserLevels = {"False", Nothing}, .Passwords = {"pw", Nothing}}
        Assert.True(oUsers.WriteUsers())
        Dim oRead As New cUserXML
        Assert.True(oRead.ReadUsers())
        Assert.Equal(0, oRead.CheckLogin("ann", "pw"))
        Assert.Equal("Ann Lab", oRead.GetNameByUserName("ann"))
    End Sub

End Class
