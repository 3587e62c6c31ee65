Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Units

Namespace CellItems
''' <summary>
''' Items sort by hash code, then key, then measured number, so a group can put its entries in a
''' fixed order before comparing them.
''' </summary>
Friend Class CellItem
    Implements IComparable(Of CellItem)

#Region "Properties"
    Friend Property Cell As Cell

    Friend Property Label As String

    Friend ReadOnly Property Unit As String
        Get
            Return GetUnitNameByUnitType(_unit)
        End Get
    End Property

    Friend ReadOnly Property HasCell As Boolean
        Get
            Return Cell.HasValue
        End Get
    End Property

#End Region

#Region "Private data"

    Private _unit As String
    Private _key As Integer
    Private _hashCode As Integer

#End Region

#Region "Constructors"

    ''' <summary>
    ''' One classification reference value of a cell: items of the same source and reference with
    ''' equal cell values are one item (the key holds both ids, the hash adds the value). The unit
    ''' is the unit type of a measure column, else empty.
    ''' </summary>
    Friend Sub New(ByVal cell As Cell, ByVal sourceId As String, ByVal referenceId As String)
        Me.Cell = cell
        Label = referenceId
        _unit = If(TypeOf cell.Column Is MeasureValueColumnBase, CType(cell.Column, MeasureValueColumnBase).UnitType.ToString(), String.Empty)
        _key = (sourceId & "|" & referenceId).GetHashCode()
        _hashCode = _key Xor If(cell.Value Is Nothing, 0, cell.Value.GetHashCode())
    End Sub

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Matching ignores case, and the symbol returned is upper-cased too, so "m2" comes back as
    ''' "M2". Unknown types, Unknown and Dimensionless give an empty string.
    ''' </summary>
    Private Function GetUnitNameByUnitType(ByVal type As String) As String
        Select Case type.ToUpper
            Case UnitType.Angle.ToString().ToUpper
                Return "°".ToUpper
            Case UnitType.Area.ToString().ToUpper
                Return "m2".ToUpper
            Case "AreaPerMass".ToUpper
                Return "m2/kg".ToUpper
            Case UnitType.Length.ToString().ToUpper
                Return "m".ToUpper
            Case UnitType.Time.ToString().ToUpper
                Return "min".ToUpper
            Case UnitType.Mass.ToString().ToUpper
                Return "kg".ToUpper
            Case UnitType.Unknown.ToString.ToUpper
                Return String.Empty
            Case UnitType.Dimensionless.ToString().ToUpper
                Return String.Empty
        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' The stored unit type name is matched against these names ignoring case; anything else
    ''' gives an empty label.
    ''' </summary>
    Friend Function GetUnitLabel() As String
        Dim resultInfo = _unit.ToUpper
        Select Case resultInfo
            Case "Duration".ToUpper
                Return "min"
            Case "WD_MASS_PER_CAPACITANCE".ToUpper
                Return "µg/F"
            Case "Length".ToUpper
                Return "mm"
            Case "Mass".ToUpper
                Return "kg"
            Case "VELOCITY_UNIT".ToUpper
                Return "m/s"
            Case "Area".ToUpper
                Return "m2"
            Case UnitType.Unknown.ToString
                Return String.Empty
            Case UnitType.Dimensionless.ToString
                Return String.Empty
        End Select
        Return String.Empty
    End Function

#End Region

#Region "Private axilary"


#End Region

#Region "Comparison"

    Public Overloads Overrides Function GetHashCode() As Integer
        Return _hashCode
    End Function

    ''' <summary>
    ''' Label and unit are not compared.
    ''' </summary>
    Public Overrides Function Equals(ByVal o As Object) As Boolean
        If o Is Nothing Then
            Return False
        End If

        If Not TypeOf o Is CellItem Then
            Return False
        End If

        Dim dc As CellItem = CType(o, CellItem)

        If _key <> dc._key Then
            Return False
        End If

        If Cell.Value.Equals(dc.Cell.Value) Then
            Return True
        End If
        Return False
    End Function

    Public Function CompareTo(ByVal o As CellItem) As Integer Implements IComparable(Of CellItem).CompareTo
        Dim result As Integer

        result = GetHashCode().CompareTo(o.GetHashCode())
        If result <> 0 Then
            Return result
        End If

        result = _key.CompareTo(o._key)
        If result <> 0 Then
            Return result
        End If

        ' The cast of o's value assumes it is a MeasureValue as well; other kinds of value tie at
        ' 0.
        If TypeOf Cell.Value Is MeasureValue Then
            Return CType(CType(Cell.Value, MeasureValue).Value, [Double]).CompareTo(
                CType(o.Cell.Value, MeasureValue).Value)
        End If
        Return 0
    End Function

#End Region

End Class

End Namespace
