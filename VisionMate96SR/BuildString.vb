''' <summary>
''' Builds a string from WM_USER messages: each message carries one character code in its LParam,
''' and a message carrying 0 ends the string, which is then raised with StringOK.
''' </summary>
Public Class BuildString

    Public Event StringOK(ByVal Result As String)

    Private sbReceived As New Text.StringBuilder

    Public Sub HandleReceivedMessage(ByVal lParam As IntPtr)
        Dim iChar As Integer = lParam.ToInt32()
        If iChar = 0 Then
            Dim sResult As String = sbReceived.ToString()
            sbReceived.Length = 0
            RaiseEvent StringOK(sResult)
        Else
            sbReceived.Append(ChrW(iChar))
        End If
    End Sub

End Class
