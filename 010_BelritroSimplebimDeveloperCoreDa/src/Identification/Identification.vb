Imports System.Collections.ObjectModel

Namespace Identification

#Region "IdentificationSourceKey"
''' <summary>
''' Represents the key to access a <see cref="IdentitySource"/>
''' </summary>
''' <remarks></remarks>
Public Structure IdentificationSourceKey
    Implements IComparable(Of IdentificationSourceKey)
#Region "Variables"
    ''' <summary>
    ''' A value type wrapping one integer; it compares, hashes and sorts by that integer alone.
    ''' </summary>
    Private _key As Integer
#End Region ' Variables
#Region "Constructors"
    ''' <summary>
    ''' Create new identification source key
    ''' </summary>
    ''' <param name="key"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal key As Integer)
        _key = key
    End Sub
#End Region 'Constructors
#Region "Properties"
    ''' <summary>
    ''' Return the value of the key.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Value() As Integer
        Get
            Return _key
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this instance is valid (>0).
    ''' </summary>
    ''' <value>
    '''   <c>true</c> if this instance is valid; otherwise, <c>false</c>.
    ''' </value>
    Public ReadOnly Property IsValid() As Boolean
        Get
            ' Zero and negative values are invalid, so a default IdentificationSourceKey, whose
            ' value is 0, is never valid.
            Return _key > 0
        End Get
    End Property

#End Region 'Properties
#Region "Methods"
    ''' <summary>
    ''' Gets the hash code.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetHashCode() As Integer
        ' The hash is the key value itself, so keys that are equal always hash to the same bucket.
        Return _key
    End Function

    ''' <summary>
    ''' Determines whether the specified <see cref="System.Object"/> is equal to this instance.
    ''' </summary>
    ''' <param name="obj">The <see cref="System.Object"/> to compare with this instance.</param>
    ''' <returns>
    '''   <c>true</c> if the specified <see cref="System.Object"/> is equal to this instance; otherwise, <c>false</c>.
    ''' </returns>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim result As Boolean

        'Left obj is item right obj is instance:
        If obj Is Nothing Then
            result = False
        ElseIf TypeOf obj Is IdentificationSourceKey Then
            Dim rightObject As IdentificationSourceKey = CType(obj, IdentificationSourceKey)
            result = rightObject.Value() = Me.Value()
        ElseIf TypeOf obj Is Integer Then
            ' A boxed Integer holding the same value also counts as equal, so key 5 equals 5 here,
            ' while Integer.Equals on the same pair returns False.
            result = CInt(obj) = Me.Value()
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Implements the operator ==.
    ''' </summary>
    ''' <param name="left">The left.</param>
    ''' <param name="right">The right.</param>
    ''' <returns>The result of the operator.</returns>
    Public Shared Operator =(ByVal left As IdentificationSourceKey, ByVal right As IdentificationSourceKey) As Boolean
        Dim result As Boolean

        'Left obj is item right obj is instance:
        If CObj(left) Is Nothing Then
            result = CObj(right) Is Nothing
        Else
            ' The argument is an IdentificationSourceKey, so this resolves to the typed Equals
            ' overload and compares Value alone.
            result = left.Equals(right)
        End If

        Return result
    End Operator

    ''' <summary>
    ''' Implements the operator &lt;&gt;.
    ''' </summary>
    ''' <param name="left">The left.</param>
    ''' <param name="right">The right.</param>
    ''' <returns>The result of the operator.</returns>
    Public Shared Operator <>(ByVal left As IdentificationSourceKey, ByVal right As IdentificationSourceKey) As Boolean
        Return Not left = right
    End Operator

#End Region

#Region " IEquatable<IdentificationSourceKey> Members "

    ''' <summary>
    ''' Determines whether the specified IdentificationSourceKey object is equal to the current object.
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function Equals(ByVal obj As IdentificationSourceKey) As Boolean
        Return Me.Value() = obj.Value()
    End Function

#End Region

#Region " IComparable<IdentificationKey> Members "

    ''' <summary>
    ''' The comparison method of IcomparableT 
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal other As IdentificationSourceKey) As Integer Implements IComparable(Of IdentificationSourceKey).CompareTo
        ' Integer.CompareTo orders by value without subtracting, so extreme values cannot
        ' overflow, and the ordering agrees with Equals.
        Return _key.CompareTo(other._key)
    End Function

#End Region

End Structure
#End Region ' IdentificationSourceKey

#Region "IdentificationItemCollection"
''' <summary>
''' Represents the collection of a <see cref="IdentityCollection"/>
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class IdentityCollection
    Inherits KeyedCollection(Of IdentityKey, IdentityBase)
#Region "Construction"
    ''' <summary>
    ''' Creates a new collection of identities.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the key for the specified <see cref="IdentityBase"/>.
    ''' </summary>
    ''' <param name="item">The identity for which the key will be found.</param>
    ''' <returns>The identity key.</returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetKeyForItem(ByVal item As IdentityBase) As IdentityKey
        ' Each identity is indexed by its own Key, so adding a second identity with a key already
        ' present makes KeyedCollection throw ArgumentException.
        Return item.Key
    End Function

    ''' <summary>
    ''' Gets the first item.
    ''' </summary>
    ''' <value>The first item.</value>
    Public ReadOnly Property First() As IdentityBase
        Get
            ' An empty collection yields Nothing instead of throwing, and otherwise the item at
            ' index 0 comes back in insertion order.
            If Me.Count = 0 Then
                Return Nothing
            Else
                Return Me(0)
            End If
        End Get
    End Property
#End Region


End Class
#End Region ' IdentityCollection

#Region "ReadonlyIdentityCollection"

''' <summary>
''' Represents a collection of <see cref="IdentityBase"/>
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class ReadonlyIdentityCollection
    Inherits ReadOnlyCollection(Of IdentityBase)

    '''<summary>
    ''' Creates a new collection of element instances.
    '''</summary>
    ''' <exception cref="ArgumentNullException">list is a null reference (Nothing in Visual Basic).</exception>
    '''<param name="list">The underlying collection.</param>
    Friend Sub New(ByVal list As IList(Of IdentityBase))
        ' ReadOnlyCollection wraps the given list without copying it, so later changes made
        ' through that list show through this view, and a Nothing list throws
        ' ArgumentNullException.
        MyBase.New(list)
    End Sub
End Class

#End Region ' ReadonlyIdentityCollection

#Region "NamedClassificationSystem"

''' <summary>
''' Represents a system of classifications.
''' </summary>
''' <remarks></remarks>
<DebuggerDisplay("{DebuggerDisplayValue}")> _
Public Class NamedClassificationSystem
    Inherits NamedClassification
#Region "Construction"
    ''' <summary>
    ''' Creates a new instance of a classification system.
    ''' </summary>
    ''' <param name="key">The key of the <see cref="NamedClassificationSystem"/>.</param>
    ''' <param name="name">The name of the classification system.</param>
    ''' <param name="description">The description of the classification system.</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal key As String, ByVal name As String, ByVal description As String, ByVal cube As DataCube.Cube)
        ' The constructor is Friend, so only code in this assembly can create a classification
        ' system.
        MyBase.New(key, name, description, cube)
    End Sub
#End Region

End Class

#End Region ' NamedClassificationSystem

#Region "SemanticClassificationSystem"
''' <summary>
''' Represents a collection of <see cref="SemanticClassification"/>
''' </summary>
''' <remarks></remarks>
<DebuggerDisplay("{DebuggerDisplayValue}")> _
Public NotInheritable Class SemanticClassificationSystem
    Inherits SemanticClassification


End Class
#End Region ' SemanticClassificationSystem


#Region "ReferenceGeometryKey"
''' <summary>
''' Represents the Key to a <see cref="ReferenceGeometry"/> object.
''' </summary>
''' <remarks></remarks>
Public Structure ReferenceGeometryKey
    Implements IIdentificationKey
    Implements System.IComparable(Of ReferenceGeometryKey)
#Region "Variables"
    ''' <summary>
    ''' A value type wrapping one integer; it compares, hashes and sorts by that integer alone, and
    ''' it also serves as an IIdentificationKey.
    ''' </summary>
    Private _key As Integer
#End Region ' Variables

#Region "Constructors"
    ''' <summary>
    ''' Create new Identification key
    ''' </summary>
    ''' <param name="key"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal key As Integer)
        _key = key
    End Sub
#End Region 'Constructors

#Region "Properties"
    ''' <summary>
    ''' Return the value of the key.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Value() As Integer Implements IIdentificationKey.Value
        Get
            Return _key
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this instance is valid (>0).
    ''' </summary>
    ''' <value>
    '''   <c>true</c> if this instance is valid; otherwise, <c>false</c>.
    ''' </value>
    Public ReadOnly Property IsValid() As Boolean Implements IIdentificationKey.IsValid
        Get
            ' Zero and negative values are invalid, so a default ReferenceGeometryKey, whose value
            ' is 0, is never valid.
            Return _key > 0
        End Get
    End Property

#End Region 'Properties
#Region "Methods"
    ''' <summary>
    ''' Gets the hash code.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
        ' The hash is the key value itself, so keys that are equal always hash to the same bucket.
        Return _key
    End Function

    ''' <summary>
    ''' Determines whether the specified <see cref="System.Object"/> is equal to this instance.
    ''' </summary>
    ''' <param name="obj">The <see cref="System.Object"/> to compare with this instance.</param>
    ''' <returns>
    '''   <c>true</c> if the specified <see cref="System.Object"/> is equal to this instance; otherwise, <c>false</c>.
    ''' </returns>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim result As Boolean

        'Left obj is item right obj is instance:
        If obj Is Nothing Then
            result = False
        ElseIf TypeOf obj Is ReferenceGeometryKey Then
            Dim rightObject As ReferenceGeometryKey = CType(obj, ReferenceGeometryKey)
            result = rightObject.Value() = Me.Value()
        ElseIf TypeOf obj Is Integer Then
            ' A boxed Integer holding the same value also counts as equal, so key 7 equals 7 here,
            ' while Integer.Equals on the same pair returns False.
            result = CInt(obj) = Me.Value()
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Implements the operator ==.
    ''' </summary>
    ''' <param name="left">The left.</param>
    ''' <param name="right">The right.</param>
    ''' <returns>The result of the operator.</returns>
    Public Shared Operator =(ByVal left As ReferenceGeometryKey, ByVal right As ReferenceGeometryKey) As Boolean
        Dim result As Boolean

        'Left obj is item right obj is instance:
        If CObj(left) Is Nothing Then
            result = CObj(right) Is Nothing
        Else
            ' The argument is a ReferenceGeometryKey, so this resolves to the typed Equals
            ' overload and compares Value alone.
            result = left.Equals(right)
        End If

        Return result
    End Operator

    ''' <summary>
    ''' Implements the operator &lt;&gt;.
    ''' </summary>
    ''' <param name="left">The left.</param>
    ''' <param name="right">The right.</param>
    ''' <returns>The result of the operator.</returns>
    Public Shared Operator <>(ByVal left As ReferenceGeometryKey, ByVal right As ReferenceGeometryKey) As Boolean
        Return Not left = right
    End Operator

#End Region

#Region " IEquatable<ReferenceGeometryKey> Members "

    ''' <summary>
    ''' Determines whether the specified ReferenceGeometryKey object is equal to the current object.
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function Equals(ByVal obj As ReferenceGeometryKey) As Boolean
        Return Me.Value() = obj.Value()
    End Function

#End Region

#Region " Icomparable Member "

    ''' <summary>
    ''' Returns the string representing the Reference geometry.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' Only the bare integer is returned, so key 42 prints as "42".
        Return _key.ToString
    End Function


    ''' <summary>
    ''' The comparison method of IcomparableT 
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal other As ReferenceGeometryKey) As Integer Implements IComparable(Of ReferenceGeometryKey).CompareTo
        ' Integer.CompareTo orders by value without subtracting, so extreme values cannot
        ' overflow, and the ordering agrees with Equals.
        Return _key.CompareTo(other._key)
    End Function

#End Region

End Structure
#End Region ' ReferenceGeometryKey

#Region "CellKey"
''' <summary>
''' Represents the Key to a <see cref="Cell"/> instance.
''' </summary>
''' <remarks></remarks>
Public Structure CellKey
    Implements IComparable(Of CellKey)
#Region "Variables"
    ''' <summary>
    ''' A cell is addressed by a column value and a row value, and both take part in equality,
    ''' hashing and ordering.
    ''' </summary>
    Private _columnKeyValue As Integer
    Private _rowKeyValue As Integer
#End Region ' Variables

#Region "Constructors"
    ''' <summary>
    ''' Create new cell key.
    ''' </summary>
    ''' <param name="columnKey"></param>
    ''' <param name="rowKey"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal columnKey As ColumnKey, ByVal rowKey As RowKey)
        ' Only the integer values are kept, and the ColumnKey and RowKey properties build new key
        ' instances from them on each read.
        _columnKeyValue = columnKey.Value()
        _rowKeyValue = rowKey.Value()
    End Sub

    ''' <summary>
    ''' Creates new cellkey unsafe
    ''' </summary>
    ''' <param name="columnKeyValue"></param>
    ''' <param name="rowKeyValue"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal columnKeyValue As Integer, ByVal rowKeyValue As Integer)
        ' The raw values are stored without any check; callers rely on IsValid to tell whether
        ' both are positive.
        _columnKeyValue = columnKeyValue
        _rowKeyValue = rowKeyValue
    End Sub
#End Region 'Constructors

#Region "Properties"

    Public ReadOnly Property ColumnKey() As ColumnKey
        Get
            Return New ColumnKey(_columnKeyValue)
        End Get
    End Property

    Public ReadOnly Property RowKey() As RowKey
        Get
            Return New RowKey(_rowKeyValue)
        End Get
    End Property

    Friend ReadOnly Property GetColumnKeyValue() As Integer
        Get
            Return Me._columnKeyValue
        End Get
    End Property

    Friend ReadOnly Property GetRowKeyValue() As Integer
        Get
            Return Me._rowKeyValue
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this instance is valid (>0).
    ''' </summary>
    ''' <value>
    '''   <c>true</c> if this instance is valid; otherwise, <c>false</c>.
    ''' </value>
    Public ReadOnly Property IsValid() As Boolean
        Get
            ' Both parts must be positive; a default CellKey is 0 and 0 and therefore invalid.
            Return _columnKeyValue > 0 And _rowKeyValue > 0
        End Get
    End Property

#End Region 'Properties


#Region "Methods"
    ''' <summary>
    ''' Gets the hash code.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetHashCode() As Integer
        ' Equal keys always hash alike, but the XOR also collides across keys: column 1 with row 2
        ' and column 2 with row 1 both hash to 3, and any key whose column equals its row hashes
        ' to 0.
        Return _columnKeyValue.GetHashCode() Xor _rowKeyValue.GetHashCode()
    End Function


#End Region

#Region " IComparable<CellKey> Members "

    ''' <summary>
    ''' The comparison method of IcomparableT 
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal other As CellKey) As Integer Implements IComparable(Of CellKey).CompareTo
        Dim result As Integer
        'sort first on row
        If (_rowKeyValue.Equals(other._rowKeyValue)) Then
            result = _columnKeyValue.CompareTo(other._columnKeyValue)
        Else
            result = _rowKeyValue.CompareTo(other._rowKeyValue)
        End If
        Return result
    End Function

#End Region

#Region " IEquatable<CellKey> Members "
    ''' <summary>
    ''' Determines whether the specified <see cref="CellKey"/> instance is equal to this instance.
    ''' </summary>
    ''' <param name="obj">The <see cref="CellKey"/> instance to compare with this instance.</param>
    ''' <returns>
    ''' 	<c>true</c> if the specified <see cref="CellKey"/> instance is equal to this instance; otherwise, <c>false</c>.
    ''' </returns>
    Public Overloads Function Equals(ByVal obj As CellKey) As Boolean
        Return _rowKeyValue = obj._rowKeyValue AndAlso _columnKeyValue = obj._columnKeyValue
    End Function

#End Region

#Region " Overrides Equals and operators "

    ''' <summary>
    ''' Determines whether the specified <see cref="CellKey"/> instance is equal to this instance.
    ''' </summary>
    ''' <param name="obj">The <see cref="CellKey"/> instance to compare with this instance.</param>
    ''' <returns>
    ''' 	<c>true</c> if the specified <see cref="CellKey"/> instance is equal to this instance; otherwise, <c>false</c>.
    ''' </returns>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        'Left obj is item; right obj is instance:
        If Not Object.ReferenceEquals(obj, Nothing) Then
            ' Only another CellKey can be equal; both row and column must match, so a key and its
            ' swapped pair (1,2) and (2,1) differ.
            Return If(TypeOf obj Is CellKey, DirectCast(obj, CellKey)._rowKeyValue = Me._rowKeyValue AndAlso DirectCast(obj, CellKey)._columnKeyValue = Me._columnKeyValue, False)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns a <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
    ''' </summary>
    ''' <returns>
    ''' A <see cref="T:System.String"/> that represents the current <see cref="T:System.Object"/>.
    ''' </returns>
    Public Overrides Function ToString() As String
        ' The column comes first and the row second, separated by one space, so column 3 of row 12
        ' gives "3 12"; formatting uses the current culture.
        Return String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} {1}", _columnKeyValue, _rowKeyValue)
    End Function

    ''' <summary>
    ''' Implements the operator ==.
    ''' </summary>
    ''' <param name="left">The left.</param>
    ''' <param name="right">The right.</param>
    ''' <returns>The result of the operator.</returns>
    Public Shared Operator =(ByVal left As CellKey, ByVal right As CellKey) As Boolean
        Dim result As Boolean

        'Left obj is item right obj is instance:
        If CObj(left) Is Nothing Then
            result = CObj(right) Is Nothing
        Else
            ' The argument is a CellKey, so this resolves to the typed Equals overload, which
            ' needs both row and column to match.
            result = left.Equals(right)
        End If

        Return result
    End Operator

    ''' <summary>
    ''' Implements the operator &lt;&gt;.
    ''' </summary>
    ''' <param name="left">The left.</param>
    ''' <param name="right">The right.</param>
    ''' <returns>The result of the operator.</returns>
    Public Shared Operator <>(ByVal left As CellKey, ByVal right As CellKey) As Boolean
        Return Not left = right
    End Operator

#End Region 'Overrides Equals and operators

End Structure

#End Region ' CellKey

End Namespace
