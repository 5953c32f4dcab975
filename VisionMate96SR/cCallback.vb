' Collects the results of one plate scan from the SteribarDecoder callbacks into column-by-row
' grids of codes, densities and contrasts, and hands them out through the Finished event. Callers
' set the grid size, code count and expected tube count, then call Initialise, which allocates the
' grids and starts a timeout. For each tube, the decoder must report grid position, code and code
' dimension before SetBackgroundContrast, because the first three only buffer values in fields and
' SetBackgroundContrast writes them into the cell. The scan ends when the stored code count
' reaches ExpectedTubes or the timer elapses, and blFinished then makes every recording callback
' do nothing until the next Initialise.
Option Explicit On 
Option Strict On
Imports System.Math
Imports SteribarDecoder
Imports Microsoft.VisualBasic

Public Class cCallback
    Implements ISteribarDecoderCallback3
    ''' <summary>
    ''' Elapsed is raised on a thread-pool thread, since no SynchronizingObject is set, so Finished
    ''' may reach subscribers on that thread when the scan times out.
    ''' </summary>
    Private WithEvents timTimeOut As New Timers.Timer(5000)
    Dim iNumOfCodes As Integer = 96
    Dim iNumOfRows As Integer = 8
    Dim iNumOfCols As Integer = 6
    Dim iPosCol As Integer = -1
    Dim iPosRow As Integer = -1
    ''' <summary>
    ''' Starts True so decoder callbacks arriving before the first Initialise are ignored rather
    ''' than indexing arrays that do not exist yet.
    ''' </summary>
    Dim blFinished As Boolean = True
    Dim aContrast As Double(,)
    Dim aCodes As String(,)
    Dim aLastCodes As String(,)
    Dim aDensity As Integer(,)
    Dim iExpectedTubes As Integer = 96
    Dim sCode As String = String.Empty
    Dim iDensity As Integer = 0
    Dim iCodeCount As Integer = 0
    Dim blTimedOut As Boolean = False

    ''' <summary>
    ''' Number of stored codes that ends the scan early; cells pre-marked by SetNunc48 never add to
    ''' the count.
    ''' </summary>
    Property ExpectedTubes() As Integer
        Get
            Return iExpectedTubes
        End Get
        Set(ByVal value As Integer)
            iExpectedTubes = value
        End Set
    End Property

    ''' <summary>
    ''' Only used by Initialise to pick the timeout: exactly 384 gives 20 seconds, any other value 4
    ''' seconds.
    ''' </summary>
    Property NumOfCodes() As Integer
        Get
            Return iNumOfCodes

        End Get
        Set(ByVal value As Integer)
            iNumOfCodes = value
        End Set
    End Property

    ''' <summary>
    ''' Read by Initialise when it sizes the grids, so a change only takes effect at the next
    ''' Initialise.
    ''' </summary>
    Property NumOfRows() As Integer
        Get
            Return iNumOfRows

        End Get
        Set(ByVal value As Integer)
            iNumOfRows = value
        End Set
    End Property
    Property NumOfCols() As Integer
        Get
            Return iNumOfCols

        End Get
        Set(ByVal value As Integer)
            iNumOfCols = value
        End Set
    End Property

    ''' <summary>
    ''' The three arrays are passed by reference, and the class keeps using them until Initialise
    ''' replaces them with new ones.
    ''' </summary>
    Event Finished(ByVal acontrast As Double(,), ByVal acodes As String(,), ByVal aDensity As Integer(,))

    ''' <summary>
    ''' Must be called before each scan and after NumOfRows, NumOfCols, NumOfCodes and isNunc48 are
    ''' settled.
    ''' </summary>
    Sub Initialise(ByVal isNunc48 As Boolean)
        Try
            ' Grids are indexed (column, row); with the defaults of 6 columns and 8 rows each
            ' holds 48 cells, bounds 0..5 and 0..7. aCodes is sized first because SetNunc48 reads
            ' its bounds.
            ReDim aCodes(iNumOfCols - 1, iNumOfRows - 1)
            If isNunc48 Then
                SetNunc48()
            End If
            ' ReDim without Preserve creates fresh zeroed arrays, so arrays handed out by an
            ' earlier Finished are not overwritten by the new scan.
            ReDim aDensity(iNumOfCols - 1, iNumOfRows - 1)
            ReDim aContrast(iNumOfCols - 1, iNumOfRows - 1)
            ReDim aLastCodes(iNumOfCols - 1, iNumOfRows - 1)
            iCodeCount = 0
            blFinished = False
            ' Switching the timer off and then on again restarts its countdown from this call, so
            ' a timer left running by an earlier scan cannot end this one early.
            timTimeOut.Enabled = False
            blTimedOut = False
            If Not timTimeOut.Enabled Then
                If iNumOfCodes = 384 Then
                    timTimeOut.Interval = 20000
                Else
                    timTimeOut.Interval = 4000
                End If
                timTimeOut.Enabled = True
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' These public subs and the ISteribarDecoderCallback2 members below have empty bodies; only
    ''' the ISteribarDecoderCallback3 members SetGridPosition, SetCode, SetCodeDimension and
    ''' SetBackgroundContrast record anything.
    ''' </summary>
    Sub SetCode(ByVal bstrCode As String)

    End Sub

    Sub SetCodeDimension(ByVal iX As Integer, ByVal iY As Integer)

    End Sub

    Sub SetCodeRectangle(ByVal iX1 As Integer, ByVal iY1 As Integer, ByVal iX2 As Integer, ByVal iY2 As Integer, ByVal iX3 As Integer, ByVal iY3 As Integer, ByVal iX4 As Integer, ByVal iY4 As Integer)

    End Sub

    Sub SetCodeSubType(ByVal iSubType As Integer)

    End Sub

    Sub SetCodeType(ByVal iType As Integer)

    End Sub

    Sub SetDecodingTime(ByVal iTime As Integer)

    End Sub

    Sub SetGridPosition(ByVal iX As Integer, ByVal iY As Integer)

    End Sub


    Sub SetNumOfCodes(ByVal iFramenumber As Integer, ByVal iNumOfCodes As Integer)

    End Sub

    Sub SetNumOfReedSolomons(ByVal iNumOfReedSolomons As Integer)

    End Sub

    Sub SetPatternQuality(ByVal iQuality As Integer)

    End Sub

    Sub SetRejectionReason(ByVal iRejectionReason As Integer)

    End Sub

    Sub SetResult(ByVal bResult As Boolean)

    End Sub

    Sub SetAxialNonUniformity(ByVal dNonUniformity As Double)

    End Sub

    Private Sub ISteribarDecoderCallback2_SetCode(ByVal bstrCode As String) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCode

    End Sub

    Sub SetCodeContrast(ByVal dContrast As Double)

    End Sub

    Private Sub ISteribarDecoderCallback2_SetCodeDimension(ByVal iX As Integer, ByVal iY As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCodeDimension

    End Sub

    Private Sub ISteribarDecoderCallback2_SetCodeRectangle(ByVal iX1 As Integer, ByVal iY1 As Integer, ByVal iX2 As Integer, ByVal iY2 As Integer, ByVal iX3 As Integer, ByVal iY3 As Integer, ByVal iX4 As Integer, ByVal iY4 As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCodeRectangle

    End Sub

    Sub SetCodeRegionMean(ByVal dMean As Double)

    End Sub

    Private Sub ISteribarDecoderCallback2_SetCodeSubType(ByVal iSubType As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCodeSubType

    End Sub

    Private Sub ISteribarDecoderCallback2_SetCodeType(ByVal iType As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCodeType

    End Sub

    Private Sub ISteribarDecoderCallback2_SetDecodingTime(ByVal iTime As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetDecodingTime

    End Sub

    Sub SetEx2Support(ByVal bSupported As Boolean)

    End Sub

    Private Sub ISteribarDecoderCallback2_SetGridPosition(ByVal iX As Integer, ByVal iY As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetGridPosition

    End Sub

    Private Sub ISteribarDecoderCallback2_SetNumOfCodes(ByVal iFramenumber As Integer, ByVal iNumOfCodes As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetNumOfCodes

    End Sub

    Private Sub ISteribarDecoderCallback2_SetNumOfReedSolomons(ByVal iNumOfReedSolomons As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetNumOfReedSolomons

    End Sub

    Private Sub ISteribarDecoderCallback2_SetPatternQuality(ByVal iQuality As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetPatternQuality

    End Sub

    Sub SetPrintGrowth(ByVal dHorizontal As Double, ByVal dVertical As Double)

    End Sub

    Private Sub ISteribarDecoderCallback2_SetRejectionReason(ByVal iRejectionReason As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetRejectionReason

    End Sub

    Private Sub ISteribarDecoderCallback2_SetResult(ByVal bResult As Boolean) Implements SteribarDecoder.ISteribarDecoderCallback2.SetResult

    End Sub

    ''' <summary>
    ''' Ends the scan with whatever the grids hold so far; cells never read stay Nothing in aCodes
    ''' and zero in aDensity and aContrast.
    ''' </summary>
    Private Sub timTimeOut_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timTimeOut.Elapsed
        Try
            timTimeOut.Enabled = False
            ' The scan ends here: codes the decoder reports after the timeout are ignored.
            blFinished = True
            blTimedOut = True

            RaiseEvent Finished(aContrast, aCodes, aDensity)


        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    Public Sub SetAxialNonUniformity1(ByVal dNonUniformity As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetAxialNonUniformity

    End Sub

    ''' <summary>
    ''' Commits the buffered sCode and iDensity to the cell at the last reported grid position. If
    ''' no position was reported since Initialise, the index -1 throws, and the exception is caught
    ''' and logged.
    ''' </summary>
    Public Sub SetBackgroundContrast(ByVal dContrast As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetBackgroundContrast
        Try
            ' A cell already holding a code, including one marked by SetNunc48, is skipped so a
            ' repeat read is not counted twice.
            If Not blFinished AndAlso (aCodes(iPosCol, iPosRow) Is Nothing Or blTimedOut = True) Then
                ' An empty code leaves the cell Nothing, so a later read of the same cell can
                ' still fill it.
                If sCode <> "" Then
                    aCodes(iPosCol, iPosRow) = sCode
                    iCodeCount += 1
                End If
                ' Density is overwritten on each accepted read, so it follows the most recent read
                ' of a cell that still has no code.
                aDensity(iPosCol, iPosRow) = iDensity

                ' Keeps the first non-zero contrast for a cell: a read without a code at contrast
                ' 0.4 followed by a coded read at 0.6 leaves 0.4 stored beside the code.
                If aContrast(iPosCol, iPosRow) = 0 Then
                    aContrast(iPosCol, iPosRow) = dContrast
                End If

                ' With ExpectedTubes 96, the 96th newly stored code stops the timer and raises
                ' Finished once; blFinished then blocks further commits.
                If iCodeCount = iExpectedTubes Or blTimedOut = True Then
                    timTimeOut.Enabled = False
                    blFinished = True
                    aLastCodes = aCodes

                    RaiseEvent Finished(aContrast, aCodes, aDensity)


                End If
            End If
        Catch ex As Exception
            Trace.TraceError(System.Reflection.MethodBase.GetCurrentMethod.ToString & " Error is: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pre-fills alternating cells with "Empty" in a checkerboard: cells where column and row are
    ''' both even or both odd. On a 6 by 8 grid that marks 24 of the 48 cells, e.g. (0,0) and (1,1)
    ''' but not (0,1).
    ''' </summary>
    Private Sub SetNunc48()
        Try
            For icol As Integer = 0 To aCodes.GetUpperBound(0)
                For irow As Integer = 0 To aCodes.GetUpperBound(1)
                    ' Even columns mark even rows and odd columns mark odd rows, so neighbouring
                    ' cells in a row or column never share a mark.
                    If icol Mod 2 = 0 Then
                        If irow Mod 2 = 0 Then
                            aCodes(icol, irow) = "Empty"
                        End If
                    Else
                        If irow Mod 2 = 1 Then
                            aCodes(icol, irow) = "Empty"
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Buffers the code for the next SetBackgroundContrast call instead of storing it in the grid
    ''' directly.
    ''' </summary>
    Public Sub SetCode2(ByVal bstrCode As String) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCode
        If Not blFinished Then
            ' In Visual Basic a string compared with Nothing equals "", so both a null and an
            ' empty code are buffered as "".
            If bstrCode = Nothing Then
                sCode = ""

            Else
                sCode = bstrCode
            End If
        End If

    End Sub

    Public Sub SetCodeContrast1(ByVal dContrast As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeContrast

    End Sub

    ''' <summary>
    ''' Only the X dimension is kept as the density value; iY is not used.
    ''' </summary>
    Public Sub SetCodeDimension2(ByVal iX As Integer, ByVal iY As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeDimension
        If Not blFinished Then
            iDensity = iX
        End If
    End Sub

    Public Sub SetCodeRectangle2(ByVal iX1 As Integer, ByVal iY1 As Integer, ByVal iX2 As Integer, ByVal iY2 As Integer, ByVal iX3 As Integer, ByVal iY3 As Integer, ByVal iX4 As Integer, ByVal iY4 As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeRectangle

    End Sub

    Public Sub SetCodeRegionMean1(ByVal dMean As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeRegionMean

    End Sub

    Public Sub SetCodeSubType2(ByVal iSubType As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeSubType

    End Sub

    Public Sub SetCodeType2(ByVal iType As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeType

    End Sub

    Public Sub SetDecodingTime2(ByVal iTime As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetDecodingTime

    End Sub

    Public Sub SetEx2Support1(ByVal bSupported As Boolean) Implements SteribarDecoder.ISteribarDecoderCallback3.SetEx2Support

    End Sub

    ''' <summary>
    ''' X is taken as the column and Y as the row, matching the (column, row) order of the grids;
    ''' out-of-range values make the next SetBackgroundContrast throw, and the exception is caught
    ''' and logged.
    ''' </summary>
    Public Sub SetGridPosition2(ByVal iX As Integer, ByVal iY As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetGridPosition
        If Not blFinished Then
            iPosCol = iX
            iPosRow = iY
        End If
    End Sub

    Public Sub SetNumOfCodes2(ByVal iFramenumber As Integer, ByVal iNumOfCodes As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetNumOfCodes

    End Sub

    Public Sub SetNumOfReedSolomons2(ByVal iNumOfReedSolomons As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetNumOfReedSolomons

    End Sub

    Public Sub SetPatternQuality2(ByVal iQuality As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetPatternQuality

    End Sub

    Public Sub SetPrintGrowth1(ByVal dHorizontal As Double, ByVal dVertical As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetPrintGrowth

    End Sub

    Public Sub SetRejectionReason2(ByVal iRejectionReason As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetRejectionReason

    End Sub

    Public Sub SetResult2(ByVal bResult As Boolean) Implements SteribarDecoder.ISteribarDecoderCallback3.SetResult

    End Sub
End Class
