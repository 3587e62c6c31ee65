' Combines columns that share one identity into a single row-group column. A column is accepted
' only if its identities include that identity and, after the first, it matches the column type,
' aggregation type and (for measure columns) unit that the first column fixed. Removing the last
' column resets type, aggregation and unit. The identities common to every member are computed on
' demand and cached; an add that passes the identity check, and every remove or update, discards
' the cache. Equality and hashing use the identity alone.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel

Public Class RowGroupColumn
    Private ReadOnly _identity As IdentityBase
    Private ReadOnly _columns As Query.ColumnCollection

    Sub New(ByVal identity As IdentityBase)
        _identity = identity
        ' Type and aggregation stay Unknown until a first column sets them.
        _columnType = ColumnType.Unknown
        _columns = New Query.ColumnCollection
        _aggregationType = AggregationType.Unknown
    End Sub

    Sub New(ByVal identity As IdentityBase, ByVal column As ColumnBase)
        _identity = identity
        _aggregationType = AggregationType.Unknown
        _columnType = ColumnType.Unknown
        _columns = New Query.ColumnCollection
        ' The result of AddColumn is ignored, so a column lacking this identity leaves the group
        ' empty.
        AddColumn(column)
    End Sub


    ''' <inheridoc />
    Public ReadOnly Property Key As Integer
        Get
            Return _identity.Key.Value
        End Get
    End Property

    ''' <inheridoc />
    Public ReadOnly Property Identity As IdentityBase
        Get
            Return _identity
        End Get
    End Property

    ''' <inheridoc />
    Public ReadOnly Property Name As String
        Get
            Return _identity.Name
        End Get
    End Property

    ''' <inheridoc />
    Public ReadOnly Property ColumnCount As Integer
        Get
            Return _columns.Count
        End Get
    End Property

    ''' <inheridoc />
    Public ReadOnly Property Columns As Query.ColumnReadOnlyCollection
        Get
            ' Each call builds a new read-only wrapper over the internal collection.
            Return New Query.ColumnReadOnlyCollection(_columns)
        End Get
    End Property


    Private _commonIdentities As Generic.List(Of IdentityBase)

    ''' <inheridoc />
    Public ReadOnly Property CommonIdentities As ObjectModel.ReadOnlyCollection(Of IdentityBase)
        Get
            ' The list is built lazily and kept until a change to the columns clears it.
            If _commonIdentities Is Nothing Then
                Dim dict As New Generic.Dictionary(Of IdentityBase, Integer)

                'Detecting matching identities and make sum of keys
                For Each item In _columns
                    ' Counts how many member columns list each identity.
                    For Each xId As IdentityBase In item.Identities
                        If dict.ContainsKey(xId) Then
                            dict(xId) += 1
                        Else
                            dict.Add(xId, 1)
                        End If
                    Next
                Next

                'Make list of identities with sum of keys same as count of items
                _commonIdentities = New Generic.List(Of IdentityBase)
                For Each keyValue In dict
                    ' Keeps identities whose count equals the number of columns. With three
                    ' columns, an identity found in all three has count 3 and is kept, while one
                    ' found in two has count 2 and is dropped. With no columns the dictionary is
                    ' empty, so the result is empty.
                    If keyValue.Value = Me.ColumnCount Then _commonIdentities.Add(keyValue.Key)
                Next

            End If

            Return _commonIdentities.AsReadOnly
        End Get
    End Property

    Private _columnType As ColumnType

    ''' <inheridoc />
    Public ReadOnly Property ColumnType As ColumnType
        Get
            Return _columnType
        End Get
    End Property

    Private _unit As UnitDefinitionBase

    ''' <inheridoc />
    Public ReadOnly Property Unit As UnitDefinitionBase
        Get
            Return _unit
        End Get
    End Property

    ''' <inheridoc />
    Public ReadOnly Property UnitType As Units.UnitType
        Get
            ' Without a unit, the value zero of UnitType is returned.
            If _unit Is Nothing Then Return 0
            Return _unit.UnitType
        End Get
    End Property

    Private _aggregationType As AggregationType

    ''' <inheridoc />
    Public ReadOnly Property AggregationType As AggregationType
        Get
            Return _aggregationType
        End Get
    End Property

    Private _isNumeric As Boolean

    ''' <inheridoc />
    Public ReadOnly Property IsNumeric As Boolean
        Get
            Return _isNumeric
        End Get
    End Property

    ''' <inheridoc />
    Public Function AddColumn(ByVal item As ColumnBase) As Boolean
        'Check for identity compatibility
        If Not item.Identities.Contains(Me.Identity) Then Return False
        ' Clear the cached common identities because the membership may change below.
        If Not _commonIdentities Is Nothing Then _commonIdentities = Nothing

        ' The first column fixes the type, aggregation, numeric flag and, for a measure column,
        ' the unit that later columns must match.
        If _columns.Count = 0 Then
            _columns.Add(item)
            _columnType = item.ColumnType
            _aggregationType = item.AggregationType
            _isNumeric = item.IsNumericColumn
            If TypeOf item Is MeasureValueColumnBase Then
                _unit = CType(item, MeasureValueColumnBase).Unit
            End If
            Return True
        End If

        If item.ColumnType <> Me.ColumnType Then Return False

        'Checking aggregation type compatibility
        If item.AggregationType <> Me.AggregationType Then Return False

        If TypeOf item Is MeasureValueColumnBase Then
            ' A measure column must have the same unit as the group, compared with the = operator.
            If Not _unit = CType(item, MeasureValueColumnBase).Unit Then Return False
        End If

        ' Duplicate keys are rejected only after all the compatibility checks pass.
        If _columns.Contains(item.Key) Then Return False

        _columns.Add(item)
        Return True
    End Function

    ''' <inheridoc />
    Public Function RemoveColumn(ByVal item As ColumnBase) As Boolean
        _commonIdentities = Nothing
        If _columns.Remove(item) Then
            ' Only emptying the group resets the type, aggregation and unit, so the next added
            ' column defines them again. The numeric flag keeps its old value.
            If _columns.Count = 0 Then
                _columnType = ColumnType.Unknown
                _aggregationType = AggregationType.Unknown
                _unit = Nothing
            End If

            Return True
        End If
        Return False
    End Function

    ''' <inheridoc />
    Public Function UpdateColumn(ByVal item As ColumnBase) As Boolean
        _commonIdentities = Nothing
        If _columns.Contains(item.Key) Then
            ' The item is stored under its existing key without the compatibility checks that
            ' AddColumn applies.
            _columns(item.Key) = item
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashing follows Equals, so two groups with the same identity are equal whatever columns
        ' they hold.
        Return _identity.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is RowGroupColumn Then
            Return Me._identity.Equals(CType(obj, RowGroupColumn).Identity)
        Else
            Return False
        End If
    End Function

End Class
End Namespace
