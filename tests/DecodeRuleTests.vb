Imports System.Threading
Imports SteribarDecoder

Public Class DecodeRuleTests

    ''' <summary>Reports one tube as the decoder does: position, code, dimension, contrast.</summary>
    Private Shared Sub Report(ByVal oCallback As ISteribarDecoderCallback3, ByVal iCol As Integer, ByVal iRow As Integer, ByVal sCode As String)
        ' The calls go in the order position, code, dimension, contrast, as the summary describes.
        oCallback.SetGridPosition(iCol, iRow)
        oCallback.SetCode(sCode)
        oCallback.SetCodeDimension(12, 12)
        oCallback.SetBackgroundContrast(0.5)
    End Sub

    Private Shared Function NewCallback(ByVal iCols As Integer, ByVal iRows As Integer, ByVal iExpected As Integer, ByVal blNunc48 As Boolean, ByVal oDone As ManualResetEvent, ByVal aResult As List(Of String(,))) As cCallback
        ' NumOfCodes is always the full grid size, while ExpectedTubes may be smaller: the Nunc 48
        ' test passes 48 for a 96-cell grid.
        Dim oCallback As New cCallback With {.NumOfCols = iCols, .NumOfRows = iRows, .NumOfCodes = iCols * iRows, .ExpectedTubes = iExpected}
        ' The handler stores the codes array and sets the event. The tests can therefore wait on
        ' oDone, and count how many times a decode ended from the list length.
        AddHandler oCallback.Finished, Sub(aContrast(,) As Double, aCodes(,) As String, aDensity(,) As Integer)
                                           aResult.Add(aCodes)
                                           oDone.Set()
                                       End Sub
        oCallback.Initialise(blNunc48)
        Return oCallback
    End Function

    <Fact>
    Public Sub TheExpectedTubeCountEndsTheDecodeAtOnce()
        Dim oDone As New ManualResetEvent(False), aResult As New List(Of String(,))
        Dim oCallback As cCallback = NewCallback(12, 8, 96, False, oDone, aResult)
        For c As Integer = 0 To 11
            For r As Integer = 0 To 7
                ' This makes 96 reports for a 12 x 8 rack, each with its own code such as C3R5, so
                ' the last cell C11R7 shows that positions were placed by column and row.
                Report(oCallback, c, r, "C" & c & "R" & r)
            Next
        Next
        Assert.True(oDone.WaitOne(1000))
        Assert.Equal("C11R7", aResult(0)(11, 7))
    End Sub

    <Fact>
    Public Sub TheTimeoutEndsTheDecodeWithTubesMissingAndEmptyCodesUncounted()
        Dim oDone As New ManualResetEvent(False), aResult As New List(Of String(,))
        Dim oCallback As cCallback = NewCallback(6, 4, 24, False, oDone, aResult)
        Report(oCallback, 0, 0, "A")
        ' An empty code is reported but is expected not to count toward the 24 tubes, so the
        ' decode cannot end early.
        Report(oCallback, 1, 0, "")
        ' No finish within 2 seconds but one within the next 5 means the timeout falls between 2
        ' and 7 seconds after the reports.
        Assert.False(oDone.WaitOne(2000))
        Assert.True(oDone.WaitOne(5000))
        ' A report after the decode has ended must not raise Finished again, so the list should
        ' still hold one result.
        Report(oCallback, 0, 0, "LATE")
        Assert.Equal(1, aResult.Count)
        Assert.Equal("A", aResult(0)(0, 0))
        ' Cells that got an empty code or no report at all are expected to stay Nothing.
        Assert.Null(aResult(0)(1, 0))
        Assert.Null(aResult(0)(5, 3))
    End Sub

    <Fact>
    Public Sub Nunc48MarksEveryOtherCellEmptyAndEndsAfter48Tubes()
        Dim oDone As New ManualResetEvent(False), aResult As New List(Of String(,))
        Dim oCallback As cCallback = NewCallback(12, 8, 48, True, oDone, aResult)
        For c As Integer = 0 To 11
            For r As Integer = 0 To 7
                ' Only cells whose column plus row is odd get a tube, for example (1,0) and (0,1).
                ' Cells (0,0) and (1,1) are never reported, yet the Nunc 48 layout must return
                ' them as "Empty".
                If (c + r) Mod 2 = 1 Then Report(oCallback, c, r, "T" & c & r)
            Next
        Next
        Assert.True(oDone.WaitOne(1000))
        Assert.Equal("Empty", aResult(0)(0, 0))
        Assert.Equal("Empty", aResult(0)(1, 1))
        ' Codes are "T" followed by column then row, so cell (1,0) reads T10.
        Assert.Equal("T10", aResult(0)(1, 0))
    End Sub

    <Fact>
    Public Sub CellsAreClassifiedAsCodeNoReadNoTubeAndCounted()
        Dim oMain As New frmMain
        ' One row of four cells: a code, two cells without a code that differ only in contrast,
        ' and a cell already marked "Empty".
        Dim aCodes(,) As String = {{"X1", Nothing, Nothing, "Empty"}}
        Dim aContrast(,) As Double = {{0.4, 0.3, 0, 0}}
        Dim aRack(,) As String = CType(ProgramHost.Invoke(oMain, "BuildRack", aCodes, aContrast), String(,))
        ' The expected rule is that a code is kept, no code with contrast 0.3 becomes "No Read",
        ' no code with contrast 0 becomes "No Tube", and "Empty" passes through.
        Assert.Equal({"X1", "No Read", "No Tube", "Empty"}, Enumerable.Range(0, 4).Select(Function(i) aRack(0, i)).ToArray())
        Dim oResults As New cResults
        oResults.SetRack(aRack, "No Read", "No Tube")
        ' "Empty" is expected to count as none of reads, no-reads or no-tubes, so four cells give
        ' 1, 1, 1.
        Assert.Equal({1, 1, 1}, {oResults.Reads, oResults.NoReads, oResults.NoTubes})
        oMain.Dispose()
    End Sub

End Class
