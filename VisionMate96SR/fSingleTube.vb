''' <summary>
''' A hidden form that decodes the single tube image the scanner's Tube button drops into the
''' Buttons folder, with its own smart control and a zoom callback.
''' </summary>
Public Class fSingleTube
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised only for a non-empty code, after TubeCode has been updated.
    ''' </summary>
    Public Event GotCode()

    Private WithEvents mvSmartTube As AxMVSmartControl.AxMVSmartControl
    Private WithEvents oCallbackTube As New cCallbackZoom
    Private sImageFileName As String = String.Empty
    Private sTubeCode As String = String.Empty

    ''' <summary>
    ''' The form hosts one smart control, created here and docked to fill it.
    ''' </summary>
    Public Sub New()
        mvSmartTube = New AxMVSmartControl.AxMVSmartControl
        mvSmartTube.Dock = DockStyle.Fill
        Controls.Add(mvSmartTube)
        Name = "fSingleTube"
    End Sub

    ''' <summary>
    ''' The image's file name inside the Buttons folder.
    ''' </summary>
    Public Property ImageFileName() As String
        Get
            Return sImageFileName
        End Get
        Set(ByVal value As String)
            sImageFileName = value
        End Set
    End Property

    Public ReadOnly Property TubeCode() As String
        Get
            Return sTubeCode
        End Get
    End Property

    ''' <summary>
    ''' Set ImageFileName before calling, because the path is built from sButtonsFolder and that
    ''' name at this point.
    ''' </summary>
    Public Sub DecodeImage()
        Try
            Dim oGraph As MVSmartControl.IMVSCFilterGraph = CType(mvSmartTube.GetOcx(), MVSmartControl.IMVSCFilterGraph)
            ' The graph is stopped before the file source is changed, then started again so it
            ' processes the new image.
            oGraph.Stop()
            Dim oFileSource As MVImageFileSource.CMVImageFileSource = CType(oGraph.GetFilter("FileSource"), MVImageFileSource.CMVImageFileSource)
            oFileSource.ImageFile = sButtonsFolder & "\" & sImageFileName
            oGraph.Start()
        Catch ex As Exception
            ' Failures are only logged. GotCode is not raised, and TubeCode keeps its previous
            ' value.
            Trace.TraceError(Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Private Sub mvSmartTube_Started(ByVal sender As Object, ByVal e As EventArgs) Handles mvSmartTube.Started
        Dim oGraph As MVSmartControl.IMVSCFilterGraph = CType(mvSmartTube.GetOcx(), MVSmartControl.IMVSCFilterGraph)
        ' Each time the graph starts, the decoder is enabled for Symbol36F and its results are
        ' routed to oCallbackTube.
        Dim oDecoder As SteribarDecoder.CSteribarDecoder = CType(oGraph.GetFilter("Decoder"), SteribarDecoder.CSteribarDecoder)
        oDecoder.Enable(SteribarDecoder.SymbolType.Symbol36F, True)
        oDecoder.SetInterface(oCallbackTube)
    End Sub

    Private Sub oCallbackTube_GotCode(ByVal sCode As String) Handles oCallbackTube.GotCode
        ' An empty result is ignored, so TubeCode keeps the last code that was read.
        If String.IsNullOrEmpty(sCode) Then Return
        sTubeCode = sCode
        RaiseEvent GotCode()
    End Sub

End Class
