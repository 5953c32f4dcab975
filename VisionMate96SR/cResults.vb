''' <summary>
''' The decoded rack, indexed (column, row), and its counts.
''' </summary>
Public Class cResults

    Private aRack(,) As String = New String(-1, -1) {}
    Private iReads As Integer = 0
    Private iNoReads As Integer = 0
    Private iNoTubes As Integer = 0

    ''' <summary>
    ''' Keeps the rack and counts its cells: the no-read text, the no-tube text and codes; the
    ''' "Empty" cells of a Nunc 48 rack are not counted.
    ''' </summary>
    Public Sub SetRack(ByVal aNewRack(,) As String, ByVal sNoRead As String, ByVal sNoTube As String)
        aRack = aNewRack
        iReads = 0
        iNoReads = 0
        iNoTubes = 0
        For Each sCell As String In aRack
            If sCell = sNoRead Then
                iNoReads += 1
            ElseIf sCell = sNoTube Then
                iNoTubes += 1
            ElseIf sCell <> "Empty" Then
                iReads += 1
            End If
        Next
    End Sub

    Public Function GetRack() As String(,)
        Return aRack
    End Function

    Public ReadOnly Property Reads() As Integer
        Get
            Return iReads
        End Get
    End Property

    Public ReadOnly Property NoReads() As Integer
        Get
            Return iNoReads
        End Get
    End Property

    Public ReadOnly Property NoTubes() As Integer
        Get
            Return iNoTubes
        End Get
    End Property

End Class
