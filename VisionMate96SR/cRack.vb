''' <summary>
''' Models a rack as a grid of rows and columns, plus a settings object that holds the position and
''' size of one rack. cRack works out its code count as columns times rows each time NumOfCodes is
''' read. Each read, and each change to columns or rows, also updates the shared oStatus.is96Rack
''' flag, which is true only when that product is 96. ExpectedTubes is checked against the product
''' at the moment it is set, so rows and columns should be set first. cRackSettings shows four
''' Single values under the "Rack 1" category of a property grid and keeps ScannerName hidden from
''' it.
''' </summary>
Public Class cRack
    Private iNumCols As Integer = 12
    Private iNumRows As Integer = 8
    Private iNumOfCodes As Integer = 96
    Private iExpectedTubes As Integer = 96
    Private sRackID As String = "Brimerel Rack"
    Private iRackNumber As Integer = 1
    Private sRackName As String = String.Empty
    Public Property RackName() As String
        Get
            Return sRackName
        End Get
        Set(ByVal value As String)
            sRackName = value
        End Set
    End Property
    Public Property NumCols() As Integer
        Get
            Return iNumCols
        End Get
        Set(ByVal value As Integer)
            If IsNumeric(value) Then
                iNumCols = value
                ' The flag is worked out through NumOfCodes after the new column count is stored.
                ' For example, 12 columns by 8 rows gives 96 and sets it true, while 6 by 8 gives
                ' 48 and sets it false. NumOfCodes has already set the flag by the time this
                ' branch writes it.
                If Me.NumOfCodes = 96 Then
                    oStatus.is96Rack = True
                Else
                    oStatus.is96Rack = False
                End If

            End If
        End Set
    End Property
    Public Property NumRows() As Integer
        Get
            Return iNumRows
        End Get
        Set(ByVal value As Integer)
            If IsNumeric(value) Then
                iNumRows = value
                ' Mirrors NumCols: the flag follows the new row count times the current column
                ' count.
                If Me.NumOfCodes = 96 Then
                    oStatus.is96Rack = True
                Else
                    oStatus.is96Rack = False
                End If
            End If
        End Set
    End Property
    Public ReadOnly Property NumOfCodes() As Integer
        Get
            Try
                ' The stored field is overwritten on every read. Its starting value of 96 only
                ' matches the default 12 by 8 grid.
                iNumOfCodes = iNumCols * iNumRows
                If iNumOfCodes = 96 Then
                    oStatus.is96Rack = True
                Else
                    oStatus.is96Rack = False
                End If
                Return iNumOfCodes
            Catch ex As Exception
                ' If the multiplication fails, for example on overflow under VB's default checked
                ' arithmetic, the getter returns -1 instead of throwing.
                Return -1
            End Try
        End Get

    End Property

    Public Property ExpectedTubes() As Integer
        Get
            Return iExpectedTubes
        End Get
        Set(ByVal value As Integer)
            ' A value above the current capacity is ignored and the old value stays. On an 8 by 12
            ' rack, 100 is dropped but 96 is kept.
            If IsNumeric(value) AndAlso value <= Me.NumOfCodes Then
                iExpectedTubes = value
            End If
        End Set
    End Property
    Public Property RackID() As String
        Get
            Return sRackID
        End Get
        Set(ByVal value As String)
            ' Nothing leaves the previous ID in place, but an empty string is accepted.
            If Not value Is Nothing Then
                sRackID = value
            End If

        End Set
    End Property
End Class

''' <summary>
''' Derives from StringConverter, yet it declares no conversion overrides; its members are plain
''' settings.
''' </summary>
Public Class cRackSettings
    Inherits System.ComponentModel.StringConverter
    Public Sub New()
    End Sub
    Private iR1Left As Single = 0.87
    Private iR1Top As Single = 1.29
    Private iR1Width As Single = 2.84
    Private iR1Height As Single = 4.25
    Private sScannerName As String = String.Empty

    ''' <summary>
    ''' Each DefaultValue matches its field's starting value, so a property grid treats the value as
    ''' unmodified until it is edited.
    ''' </summary>
    <System.ComponentModel.DefaultValue(0.87F), _
     System.ComponentModel.Category("Rack 1"), _
     System.ComponentModel.DisplayName("Left position"), _
     System.ComponentModel.Description("Rack 1: The position of the left side of the rack")> Public Property R1Left() As Single
        Get
            Return iR1Left
        End Get
        Set(ByVal value As Single)
            iR1Left = value
        End Set
    End Property
    <System.ComponentModel.DefaultValue(1.29F), _
      System.ComponentModel.Category("Rack 1"), _
      System.ComponentModel.DisplayName("Top position"), _
      System.ComponentModel.Description("Rack 1: The position of the Top of the rack")> Public Property R1Top() As Single
        Get
            Return iR1Top
        End Get
        Set(ByVal value As Single)
            iR1Top = value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(2.84F), _
     System.ComponentModel.Category("Rack 1"), _
     System.ComponentModel.DisplayName("Width"), _
     System.ComponentModel.Description("Rack 1: The Width of the rack")> Public Property R1Width() As Single
        Get
            Return iR1Width
        End Get
        Set(ByVal value As Single)
            iR1Width = value
        End Set
    End Property


    <System.ComponentModel.DefaultValue(4.25F), _
      System.ComponentModel.Category("Rack 1"), _
      System.ComponentModel.DisplayName("Height"), _
      System.ComponentModel.Description("Rack 1: The Height of the rack")> Public Property R1Height() As Single
        Get
            Return iR1Height
        End Get
        Set(ByVal value As Single)
            iR1Height = value
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the property grid but still readable and writable from code.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property ScannerName() As String
        Get
            Return sScannerName
        End Get
        Set(ByVal value As String)
            sScannerName = value
        End Set
    End Property
End Class
