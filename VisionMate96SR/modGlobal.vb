Option Strict On

Module modGlobal

    'Folders, with the system's own separator, which the Buttons folder's watcher needs
    Public ReadOnly sAppFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Brimerel", "VisionMate SR")
    Public sConfigFolder As String = IO.Path.Combine(sAppFolder, "Config")
    Public sTraceFolder As String = IO.Path.Combine(sAppFolder, "Trace")
    Public sImagesFolder As String = IO.Path.Combine(sAppFolder, "Images")
    Public sButtonsFolder As String = IO.Path.Combine(sAppFolder, "Buttons")

    'Shared objects
    Public tSwitch As TraceSwitch
    Public fMain As frmMain
    Public oStatus As New cStatus
    Public oTCPSettings As New TCPCommands
    Public oImageControl As New cImageControl
    Public oRackSettings As New cRackSettings
    Public oScanner As New cRackSettings

    ''' <summary>
    ''' Turns a prefix or suffix setting into the text to send: a setting made only of bracketed
    ''' character codes, e.g. [13] or [13][10], gives those control characters; any other text is
    ''' used as it is.
    ''' </summary>
    Public Function GetPrefix(ByVal s As String) As String
        If s Is Nothing OrElse Not Text.RegularExpressions.Regex.IsMatch(s, "^(\[\d{1,3}\])+$") Then Return s
        Dim sResult As String = String.Empty
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(s, "\d+")
            sResult &= ChrW(CInt(m.Value))
        Next
        Return sResult
    End Function

End Module
