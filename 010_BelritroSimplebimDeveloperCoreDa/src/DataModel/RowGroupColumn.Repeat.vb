' Groups several columns that share one identity into a single logical column, so they can be
' treated as one. AddColumn admits a column only if it carries the group identity. The first
' admitted column sets the group's column type, aggregation type, numeric flag and unit, and later
' columns must match them. CommonIdentities is computed lazily and cached, and every add, remove
' or update clears that cache. Equality and hashing depend only on the group identity.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel
    Public Class RowGroupColumn
        Private _identity As IdentityBase
        Private _columns As ColumnCollection
        Private _dataType As ColumnType = ColumnType.Unknown
        Private _isNumeric As Boolean
        Private _unit As UnitDefinitionBase
        Private _aggregationType As DataCube.AggregationType = DataCube.AggregationType.Unknown
        ''' <summary>
        ''' Cached result of CommonIdentities; Nothing means it must be recomputed on the next read.
        ''' </summary>
        Private _commonIdentities As List(Of IdentityBase)

        Public Sub New(ByVal identity As IdentityBase)
            _identity = identity
            _columns = New ColumnCollection
        End Sub

        Public Sub New(ByVal identity As IdentityBase, ByVal column As ColumnBase)
            _identity = identity
            _columns = New ColumnCollection
            AddColumn(column)
        End Sub

        #Region "Properties"

        Public ReadOnly Property Key() As Integer
            Get
                Return _identity.Key.Value
            End Get
        End Property

        Public ReadOnly Property Identity() As IdentityBase
            Get
                Return _identity
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _identity.Name
            End Get
        End Property

        Public ReadOnly Property ColumnCount() As Integer
            Get
                Return _columns.Count
            End Get
        End Property

        ''' <summary>
        ''' Each read wraps the current internal collection in a new read-only view, so callers
        ''' cannot add or remove columns except through AddColumn and RemoveColumn.
        ''' </summary>
        Public ReadOnly Property Columns() As ColumnReadOnlyCollection
            Get
                Return New ColumnReadOnlyCollection(_columns)
            End Get
        End Property

        Public ReadOnly Property CommonIdentities() As ReadOnlyCollection(Of IdentityBase)
            Get
                If _commonIdentities Is Nothing Then
                    ' Counts, for each identity, how many columns list it, so that identities
                    ' shared by all columns can be picked out.
                    Dim list As New Dictionary(Of IdentityBase, Integer)
                    For Each column As ColumnBase In _columns
                        For Each identity As IdentityBase In column.Identities
                            If list.ContainsKey(identity) Then
                                list(identity) += 1
                            Else
                                list.Add(identity, 1)
                            End If
                        Next
                    Next

                    _commonIdentities = New List(Of IdentityBase)
                    For Each kvp As KeyValuePair(Of IdentityBase, Integer) In list
                        ' An identity is kept only if its count equals the number of columns. For
                        ' example, with three columns, an identity found in all three has a count
                        ' of 3 and is kept, while one found in two is dropped. With no columns the
                        ' result is empty.
                        If kvp.Value = ColumnCount Then
                            _commonIdentities.Add(kvp.Key)
                        End If
                    Next
                End If

                Return _commonIdentities.AsReadOnly
            End Get
        End Property

        Public ReadOnly Property ColumnType() As DataModel.Columns.ColumnType
            Get
                Return _dataType
            End Get
        End Property

        Public ReadOnly Property Unit() As Belritro.simplebim.Developer.Core.Units.UnitDefinitionBase
            Get
                Return _unit
            End Get
        End Property

        Public ReadOnly Property UnitType() As Belritro.simplebim.Developer.Core.Units.UnitType
            Get
                If _unit Is Nothing Then Return Nothing
                Return _unit.UnitType
            End Get
        End Property

        Public ReadOnly Property AggregationType() As DataCube.AggregationType
            Get
                Return _aggregationType
            End Get
        End Property

        Public ReadOnly Property IsNumeric() As Boolean
            Get
                Return _isNumeric
            End Get
        End Property

        #End Region

        #Region "Public Methods"

        Public Function AddColumn(ByVal item As ColumnBase) As Boolean
            ' A column that does not carry this group's identity is always rejected, whether or
            ' not the group is empty.
            If Not item.Identities.Contains(Me.Identity) Then Return False

            ' The cache is cleared before any checks, so it is also cleared when the column is
            ' then rejected.
            _commonIdentities = Nothing

            ' Once the group has columns, a new column must match the type and aggregation fixed
            ' by the first column, and its key must not already be present.
            If _columns.Count <> 0 Then
                If item.ColumnType <> ColumnType Then Return False
                If item.AggregationType <> AggregationType Then Return False
                If TypeOf item Is MeasureValueColumnBase Then
                    ' The unit check applies only to measure-value columns. Other column kinds
                    ' skip it.
                    If Not _unit = CType(item, MeasureValueColumnBase).Unit Then Return False
                End If

                If _columns.ContainsKey(item.Key) Then Return False

                _columns.Add(item)
                Return True
            End If

            ' For the first column, nothing is compared. The column defines the group's type,
            ' aggregation, numeric flag and, for measure-value columns, the unit.
            _columns.Add(item)

            _dataType = item.ColumnType
            _aggregationType = item.AggregationType
            _isNumeric = item.IsNumericColumn

            If TypeOf item Is MeasureValueColumnBase Then
                _unit = CType(item, MeasureValueColumnBase).Unit
            End If

            Return True
        End Function

        Public Function RemoveColumn(ByVal item As ColumnBase) As Boolean
            _commonIdentities = Nothing

            If _columns.Remove(item) Then
                ' When the last column is removed, type, aggregation and unit go back to their
                ' unset state, so the next added column can set them again.
                If _columns.Count = 0 Then
                    _dataType = ColumnType.Unknown
                    _aggregationType = AggregationType.Unknown
                    _unit = Nothing
                End If

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Replaces the column stored under the same key. The identity, type, aggregation and unit
        ''' checks that AddColumn makes are not applied here.
        ''' </summary>
        Public Function UpdateColumn(ByVal item As ColumnBase) As Boolean
            _commonIdentities = Nothing
            If Not _columns.ContainsKey(item.Key) Then Return False
            _columns(item.Key) = item
            Return True
        End Function

        #End Region

        #Region "Overrides"

        ''' <summary>
        ''' Hashing and Equals both use only the identity, so two groups with the same identity are
        ''' equal even if their columns differ.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _identity.GetHashCode
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Not TypeOf obj Is RowGroupColumn Then Return False
            Return _identity.Equals(CType(obj, RowGroupColumn).Identity)
        End Function

        #End Region

    End Class
End Namespace
