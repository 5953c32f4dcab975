' Search window opened from frmMain that looks up a typed tube value in the parent's first rack
' grid. The lookup calls the parent's FindTube with the grid, the parent's current rack and the
' ignore-leading-zeros option. This form writes only the not-found message itself, and the parent
' can set the label through Result. Pressing Enter in the text box runs the same search as the
' button.
Imports System.Reflection

Public Class frmSearch
    Public Event FindTube(ByRef dgRack As DataGridView, ByVal sTube As String, ByVal iRack As Integer)

    Dim MyParent As frmMain

    Public WriteOnly Property Result() As String
        Set(ByVal value As String)
            lblResult.Text = value
        End Set

    End Property

    ''' <summary>
    ''' Keeps the calling form, because every search goes through its grid, rack and FindTube
    ''' method.
    ''' </summary>
    Public Sub New(ByVal fCalling As frmMain)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyParent = fCalling

    End Sub

    Private Sub btnFindTube_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFindTube.Click
        Dim blFound As Boolean
        Try
            ' Empty input returns at once and leaves the result label unchanged.
            If txtFindTube.Text.Length < 1 Then
                Exit Sub
            End If
            blFound = MyParent.FindTube( MyParent.dgRack1, MyParent.oCurrentRack, txtFindTube.Text, chkIgnoreLeadingZeros.Checked )
            ' Only a False result is written here. On True, this handler does not change the
            ' label.
            If Not blFound Then lblResult.Text = "Tube Not Found"
        Catch ex As Exception
            Trace.TraceError ( MethodInfo.GetCurrentMethod.ToString & " Error is: " & ex.Message )
        End Try

    End Sub

Private Sub txtFindTube_KeyUp(ByVal sender As System.Object,  ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFindTube.KeyUp
    Try
        If e.KeyCode = Keys.Enter Then
            Call btnFindTube_Click(Nothing, Nothing)
        End If
    Catch ex As Exception
        Trace.TraceError ( MethodInfo.GetCurrentMethod.ToString & " Error is: " & ex.Message )
    End Try
End Sub

Private Sub frmSearch_Load(ByVal sender As System.Object,  ByVal e As System.EventArgs) Handles Me.Load

End Sub
End Class
