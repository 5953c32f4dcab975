''' <summary>
''' Checks the entered user name and password with the users that cUserXML reads. When ReadUsers
''' returns False, it checks against a single built-in user instead. On success it raises Login with
''' the level and the user's name, then closes with OK. A wrong entry shows a message, clears only
''' the password and keeps the dialog open. Errors are logged and also leave it open. The Cancel
''' handler only raises LoginCancelled.
''' </summary>
Public Class frmLogin

    ''' <summary>
    ''' UserLevel 1 is an administrator and 0 a normal user.
    ''' </summary>
    Public Event Login(ByVal UserLevel As Integer, ByVal UserName As String)
    Public Event LoginCancelled()

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Try
            Dim oUsers As New cUserXML
            If Not oUsers.ReadUsers() Then
                ' No users file yet: the default user that the Users tab shows can log in.
                oUsers.FirstNames = New String() {"VisionMate"}
                oUsers.LastNames = New String() {"Admin"}
                oUsers.UserNames = New String() {"Admin"}
                oUsers.UserLevels = New String() {"True"}
                oUsers.Passwords = New String() {"Brimerel"}
            End If
            Dim iLevel As Integer = oUsers.CheckLogin(txtUserName.Text, txtPassword.Text)
            If iLevel = -1 Then
                MessageBox.Show("The user name or password is not correct.", "Login", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtPassword.Text = String.Empty
                Return
            End If
            RaiseEvent Login(iLevel, oUsers.GetNameByUserName(txtUserName.Text))
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        RaiseEvent LoginCancelled()
    End Sub

End Class
