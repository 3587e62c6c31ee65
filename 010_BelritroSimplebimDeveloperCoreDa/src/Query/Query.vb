Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Query
''' <summary>
''' Represents the column collection to iterate through or to access by a query specific column key.
''' </summary>
''' <seealso cref="ColumnKey"/>
Public Class ColumnReadOnlyCollection
    Implements IEnumerable(Of ColumnBase)

#Region "Fields"

    ''' <summary>
    ''' The internal column collection.
    ''' </summary>
    Private _seed As ColumnCollection

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new collection.
    ''' </summary>
    ''' <param name="seed">The <see cref="ColumnCollection"></see> the columns should be taken from.</param>
    Public Sub New(seed As ColumnCollection)

        If seed Is Nothing Then Throw New ArgumentNullException(NameOf(seed))

        ' Only the reference is kept, so later changes to the seed collection show through this
        ' view.
        _seed = seed

    End Sub

#End Region

#Region "Indexer"

    ''' <summary>
    ''' Gets a column by its key.
    ''' </summary>
    ''' <param name="key">The column’s key.</param>
    Public ReadOnly Property Item(key As ColumnKey) As ColumnBase
        Get
            Return _seed(key)
        End Get
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the item count.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return _seed.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the first column in the collection.
    ''' </summary>
    Public ReadOnly Property First As ColumnBase
        Get
            Return _seed.First
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Determines whether the collection contains a specific column defined by its key.
    ''' </summary>
    ''' <param name="key">The column’s key to search for.</param>
    ''' <returns>Returns True if the column’s key is found; otherwise, False.</returns>
    Public Function Contains(key As ColumnKey) As Boolean

        Return _
            _seed.ContainsKey(key)

    End Function

#End Region

#Region "IEnumerable Implementation"

    ''' <summary>
    ''' Iterates through the column collection.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of ColumnBase) Implements IEnumerable(Of ColumnBase).GetEnumerator

        Return _
            _seed.GetEnumerator

    End Function

    ''' <summary>
    ''' Iterates through the column collection.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator

        ' The non-generic enumerator delegates to the generic one, so both walk the same sequence.
        Return _
            GetEnumerator()

    End Function

#End Region

End Class

''' <summary>
''' A numeric comparison filter. All bounds are computed once at construction and never change
''' afterwards.
''' </summary>
Public Class DoubleValueQueryItem
    Inherits ValueQueryItem

#Region "Fields"

    Private _operator As NumericOperator
    Private _value As Double
    Private _decimals As Integer?
    Private _tolerance As Double

    Private _roundedValue As Double
    Private _ceilingValue As Double
    Private _roundedCeilingValue As Double
    Private _flooringValue As Double
    Private _roundedFlooringValue As Double

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="operator">The operator specifying the comparison type.</param>
    ''' <param name="value">The value used for the comparison.</param>
    ''' <param name="decimals">The count of decimals used for rounding or Nothing if no rounding takes place.</param>
    ''' <param name="tolerance">The tolerance value to deal with near-equal values.</param>
    Public Sub New(ByVal [operator] As NumericOperator,
                   value As Double,
                   decimals As Integer?,
                   tolerance As Double)

        _operator = [operator]
        _value = value
        _decimals = decimals
        _tolerance = tolerance

        Init()

    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="columnIdentity">A column’s designator specifying the column values shall be taken from for comparison.</param>
    ''' <param name="operator">The operator specifying the comparison type.</param>
    ''' <param name="value">The value used for the comparison.</param>
    ''' <param name="decimals">The count of decimals used for rounding or Nothing if no rounding takes place.</param>
    ''' <param name="tolerance">The tolerance value to deal with near-equal values.</param>
    Public Sub New(columnIdentity As IdentityBase,
                   ByVal [operator] As NumericOperator,
                   value As Double,
                   decimals As Integer?,
                   tolerance As Double)

        MyBase.New(columnIdentity)

        _operator = [operator]
        _value = value
        _decimals = decimals
        _tolerance = tolerance

        Init()

    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="columnIdentities">A collection designators specifying the columns values shall be taken from for comparison.</param>
    ''' <param name="operator">The operator specifying the comparison type.</param>
    ''' <param name="value">The value used for the comparison.</param>
    ''' <param name="decimals">The count of decimals used for rounding or Nothing if no rounding takes place.</param>
    ''' <param name="tolerance">The tolerance value to deal with near-equal values.</param>
    Public Sub New(columnIdentities As IEnumerable(Of IdentityBase),
                   ByVal [operator] As NumericOperator,
                   value As Double,
                   decimals As Integer?,
                   tolerance As Double)

        MyBase.New(columnIdentities)

        _operator = [operator]
        _value = value
        _decimals = decimals
        _tolerance = tolerance

        Init()

    End Sub

    ''' <summary>
    ''' Runs at the end of every constructor, after all four inputs are stored, because each derived
    ''' bound depends on them. The bounds are value plus or minus tolerance, and each bound is
    ''' rounded on its own. For example, value 1.5, tolerance 0.5 and decimals 0 give floor 1.0 and
    ''' ceiling 2.0, and the rounded value is 2.
    ''' </summary>
    Private Sub Init()

        _ceilingValue = _value + _tolerance
        _flooringValue = _value - _tolerance

        If _decimals.HasValue Then
            ' ToEven rounds midpoints to the even digit, so 2.5 with 0 decimals becomes 2, not 3.
            ' Math.Round throws for decimals outside 0 to 15.
            _roundedValue = Math.Round(_value, _decimals.Value, MidpointRounding.ToEven)
            _roundedCeilingValue = Math.Round(_ceilingValue, _decimals.Value, MidpointRounding.ToEven)
            _roundedFlooringValue = Math.Round(_flooringValue, _decimals.Value, MidpointRounding.ToEven)
        Else
            ' Without rounding, the rounded fields copy the raw ones, so callers can read the
            ' Rounded properties either way.
            _roundedValue = _value
            _roundedCeilingValue = _ceilingValue
            _roundedFlooringValue = _flooringValue
        End If

    End Sub

#End Region

#Region "XML Serialization"

    ''' <summary>
    ''' The write order below is the record layout inside section &amp;H27. Reordering or inserting
    ''' a field changes what a reader of this stream gets.
    ''' </summary>
    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)

        Dim i = New StreamSectionWriter(&H27, section)

        MyBase.AppendColumnIdentitiesToStream(i)

        ' The operator is stored as one byte, so CByte throws for an enum value outside 0 to 255.
        i.WriteByte(CByte(Me._operator))
        i.WriteDouble(Me._value)

        If _decimals.HasValue() Then
            i.WriteInteger(Me._decimals.Value)
        Else
            ' A value of -1 marks "no rounding" in the stream, the same value the Decimals
            ' property reports.
            i.WriteInteger(-1)
        End If

        i.WriteDouble(Me._tolerance)

        ' Close ends the nested section, so it must come after the last write.
        i.Close()

    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property [Operator] As NumericOperator
        Get
            Return _operator
        End Get
    End Property

    Public ReadOnly Property Value As Double
        Get
            Return _value
        End Get
    End Property

    Public ReadOnly Property RoundedValue As Double
        Get
            Return _roundedValue
        End Get
    End Property

    Public ReadOnly Property CeilingValue As Double
        Get
            Return _ceilingValue
        End Get
    End Property

    Public ReadOnly Property RoundedCeilingValue As Double
        Get
            Return _roundedCeilingValue
        End Get
    End Property

    Public ReadOnly Property FloorValue As Double
        Get
            Return _flooringValue
        End Get
    End Property

    Public ReadOnly Property RoundedFloorValue As Double
        Get
            Return _roundedFlooringValue
        End Get
    End Property

    Public ReadOnly Property HasRounding As Boolean
        Get
            Return Me._decimals.HasValue
        End Get
    End Property

    Public ReadOnly Property Decimals As Integer
        Get
            ' A value of -1 means no rounding; check HasRounding rather than relying on this
            ' value.
            Return If(_decimals.HasValue(), _decimals.Value, -1)
        End Get
    End Property

    Public ReadOnly Property HasTolerance As Boolean
        Get
            ' Only a positive tolerance counts; zero or a negative value reports False, even
            ' though Init still applies it to the bounds.
            Return _tolerance > 0
        End Get
    End Property

    Public ReadOnly Property Tolerance As Double
        Get
            Return _tolerance
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType As ColumnType
        Get
            Return ColumnType.Double
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Holds a table filter. The setter accepts Nothing.
''' </summary>
Public NotInheritable Class DragSolver

#Region "Fields"

    Private _tableFilter As TableClassificationQueryItem

#End Region

#Region "Constructors"

    Public Sub New(tableFilter As TableClassificationQueryItem)

        ' Goes through the property so that construction and later assignment share one path.
        Me.TableFilter = tableFilter

    End Sub

#End Region

#Region "Properties"

    Public Property TableFilter As TableClassificationQueryItem
        Set
            _tableFilter = Value

        End Set
        Get
            Return _tableFilter
        End Get
    End Property

#End Region

End Class

End Namespace
