Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel
    ''' <summary>
    ''' Represents raw data of a single cell within a table. Usually encapsulates <see cref="CellValueBase"/> instances and associated cell status.
    ''' Everytime a Cell value is set or its GetValue() is called, its wrapper (e.g. Cell&lt;ValueType&gt;)
    ''' creates a new CellData object that substitutes the old one.
    ''' </summary>
    Partial Public Class CellData
#Region "Private members"
        ''' <summary>
        ''' Indicates cell's status.
        ''' </summary>
        Private _status As CellStatus

        ''' <summary>
        ''' Stores the cell's current value.
        ''' </summary>
        Private _value As CellValueBase

        ''' <summary>
        ''' Indicates the name of value type employed in underlying <see cref="_value"/> (e.g. "Int32" for <see cref="Int32Value"/>,
        ''' "String16" for <see cref="String16Value"/> etc.).
        ''' </summary>
        Private _typeName As String
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates a new instance of <see cref="CellData"/> using specified cell value and sets the <see cref="Status"/> 
        ''' according to whether the value is Nothing or not. Type name is set to Nothing.
        ''' </summary>
        ''' <param name="value">The value to be associated with this instance.</param>
        Public Sub New(ByVal value As CellValueBase)
            ' In these two constructors the status is derived from the value, so Available always
            ' comes with a non-null value and Unavailable with a null one.
            If value IsNot Nothing Then
                _status = CellStatus.Available
            Else
                _status = CellStatus.Unavailable
            End If
            _value = value
            _typeName = Nothing
        End Sub

        ''' <summary>
        ''' Creates a new instance of <see cref="CellData"/> using specified cell value and type name and sets the <see cref="Status"/> 
        ''' according to whether the value is Nothing or not.
        ''' </summary>
        ''' <param name="value">The value to be associated with this instance.</param>
        ''' <param name="typeName">The type name associated with this instance.</param>
        Public Sub New(ByVal value As CellValueBase, ByVal typeName As String)
            If value IsNot Nothing Then
                _status = CellStatus.Available
            Else
                _status = CellStatus.Unavailable
            End If
            _value = value
            _typeName = typeName
        End Sub

        ''' <summary>
        ''' Creates a new instance of <see cref="CellData"/> using specified status and with null <see cref="Value"/>. Type name is null as well.
        ''' </summary>
        ''' <param name="status">The status to be associated with this instance.</param>
        Public Sub New(ByVal status As CellStatus)
            ' The status is taken as given while the value stays null, so a cell built here can be
            ' Available with no value.
            _status = status
            _value = Nothing
            _typeName = Nothing
        End Sub

        ''' <summary>
        ''' Creates a new instance of <see cref="CellData"/> using specified status and type name. Value is set to null.
        ''' </summary>
        ''' <param name="status">The status to be associated with this instance.</param>
        ''' <param name="typeName">The type name associated with this instance.</param>
        Public Sub New(ByVal status As CellStatus, ByVal typeName As String)
            _status = status
            _value = Nothing
            _typeName = typeName
        End Sub

        ''' <summary>
        ''' Creates a new instance of <see cref="CellData"/> using values from specified cell.
        ''' </summary>
        ''' <param name="cell">Another cell instance from which values are copied.</param>
        Public Sub New(ByVal cell As Cell)
            ' The status, value and type name are copied as they stand and not re-derived from the
            ' value.
            _status = cell.Status
            _value = cell.Value
            _typeName = cell.TypeName
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns the cell status.
        ''' </summary>
        Public ReadOnly Property Status As CellStatus
            Get
                Return _status
            End Get
        End Property

        ''' <summary>
        ''' Returns the cell value (may be null if cell data are unavailable).
        ''' </summary>
        Public ReadOnly Property Value As CellValueBase
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' Returns the cell value's type name (usually null, only needed for types that cannot be resolved from type of <see cref="Value"/>, f.ex. <see cref="BooleanValue"/>).
        ''' </summary>
        Public ReadOnly Property TypeName As String
            Get
                Return _typeName
            End Get
        End Property
#End Region

#Region "Equality operators"
        ''' <summary>
        ''' Two null operands are equal and a null left with a non-null right is not. A non-null
        ''' left defers to Equals, which returns False for a null right.
        ''' </summary>
        Public Shared Operator =(ByVal left As CellData, ByVal right As CellData) As Boolean
            If left Is Nothing Then
                Return right Is Nothing
            End If
            Return left.Equals(right)
        End Operator

        Public Shared Operator <>(ByVal left As CellData, ByVal right As CellData) As Boolean
            ' Defined as the negation of = so the two operators never disagree.
            Return Not left = right
        End Operator
#End Region

#Region "Overrides"
        Public Overrides Function Equals(ByVal other As Object) As Boolean
            If other Is Nothing Then
                Return False
            End If
            ' The cast selects the typed Equals overload, so both overloads share one comparison
            ' rule.
            Return TypeOf other Is CellData AndAlso Me.Equals(DirectCast(other, CellData))
        End Function

        Public Overloads Function Equals(ByVal other As CellData) As Boolean
            If other Is Nothing Then Return False
            ' Differing statuses are never equal, whatever the values hold.
            If _status <> other._status Then Return False
            ' Only Available cells compare type name and value. Cells sharing any other status are
            ' equal even if their values or type names differ.
            If _status = CellStatus.Available Then
                If _typeName <> other._typeName Then Return False
                Return _value = other._value
            End If
            Return True
        End Function

        ''' <summary>
        ''' A cell that is not Available hashes by its status alone. Otherwise, when a value is
        ''' present, its hash is used, XORed with the type name's hash if there is one. Without a
        ''' value, the status hash takes its place.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            If _status <> CellStatus.Available Then Return _status.GetHashCode()
            If _value IsNot Nothing Then
                If _typeName IsNot Nothing Then
                    Return _value.GetHashCode() Xor _typeName.GetHashCode()
                Else
                    Return _value.GetHashCode()
                End If
            Else
                If _typeName IsNot Nothing Then
                    Return _status.GetHashCode() Xor _typeName.GetHashCode()
                Else
                    Return _status.GetHashCode()
                End If
            End If
        End Function
#End Region
    End Class
End Namespace
