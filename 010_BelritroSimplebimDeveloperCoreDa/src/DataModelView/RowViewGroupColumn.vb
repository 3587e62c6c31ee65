' Combines column views that share one identity into a single logical column, as long as the views
' agree on column type and aggregation type, and on unit for measure columns. The first view added
' fixes those attributes, and every later view must match them and must not repeat a column key.
' The group also keeps the set of identities that all of its member views have in common. Each add
' narrows that set, and each removal rebuilds it from the views that remain. Equality and hashing
' use only the group's primary identity.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModelView
    <DebuggerDisplay("Name = {name}")>
    Public Class RowViewGroupColumn
        ''' <summary>
        ''' Primary identity of the group: a view is accepted only if its own identities include
        ''' this one.
        ''' </summary>
        Private mIdentity As IdentityBase
        ''' <summary>
        ''' Intersection of the identity sets of all member views, so it holds only identities that
        ''' every member carries.
        ''' </summary>
        Private mIdentities As HashSet(Of IdentityBase)
        Private mColumns As ColumnViewCollection
        ''' <summary>
        ''' Column type, aggregation type, numeric flag and unit are copied from the first view
        ''' added and then serve as the rules for every later view.
        ''' </summary>
        Private mColumnType As ColumnType
        Private mIsNumeric As Boolean
        Private mUnit As UnitDefinitionBase
        Private mAggregationType As AggregationType

        ''' <summary>
        ''' The group starts empty, so IsValid stays False until a matching view is added.
        ''' </summary>
        Sub New(identity As IdentityBase)
            Me.mIdentity = identity
            mIdentities = New HashSet(Of IdentityBase)
            mColumns = New ColumnViewCollection
            mColumnType = ColumnType.Unknown

            mAggregationType = AggregationType.Unknown
        End Sub

        ''' <summary>
        ''' The view passes through the normal add checks, so a view without this identity leaves
        ''' the group empty and invalid without raising an error.
        ''' </summary>
        Sub New(identity As IdentityBase, column As ColumnView)
            mIdentity = identity
            mIdentities = New HashSet(Of IdentityBase)
            mColumns = New ColumnViewCollection
            mColumnType = ColumnType.Unknown

            mAggregationType = AggregationType.Unknown

            AddColumnView(column)
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                ' A group counts as valid only when it has an identity and at least one member
                ' view.
                Return mIdentity IsNot Nothing AndAlso Me.mColumns.Count > 0
            End Get
        End Property

        Public ReadOnly Property ModelView As ModelView
            Get
                ' The model view is taken from the table of the first member view, and an empty
                ' group yields Nothing.
                If Me.mColumns.Count > 0 Then Return mColumns.First.Table.ModelView Else Return Nothing
            End Get
        End Property

        Public ReadOnly Property Key As Integer
            Get
                Return Me.mIdentity.Key.Value
            End Get
        End Property

        Public ReadOnly Property Identity As IdentityBase
            Get
                Return mIdentity
            End Get
        End Property

        ''' <summary>
        ''' Return all the column group's identities
        ''' </summary>
        Public ReadOnly Property AllIdentities As ReadonlyIdentityCollection
            Get
                Return New ReadonlyIdentityCollection(mIdentities)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Me.mIdentity.Name
            End Get
        End Property

        Public ReadOnly Property ColumnCount As Integer
            Get
                Return Me.mColumns.Count
            End Get
        End Property

        Public ReadOnly Property ColumnViews As ColumnViewReadOnlyCollection
            Get
                Return New ColumnViewReadOnlyCollection(mColumns)
            End Get
        End Property

        ''' <summary>
        ''' Get the type of these columns (get column type)
        ''' </summary>
        Public ReadOnly Property ColumnType As ColumnType
            Get
                Return mColumnType
            End Get
        End Property

        ''' <summary>
        ''' Get the unit of these columns (Get Unit of column)
        ''' </summary>
        Public ReadOnly Property Unit As UnitDefinitionBase
            Get
                Return mUnit
            End Get
        End Property

        Public ReadOnly Property UnitType As UnitType
            Get
                ' When the group has no unit, for example because its first view was not a measure
                ' column, Nothing is returned instead of a unit type.
                If Me.mUnit IsNot Nothing Then
                    Return mUnit.UnitType
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Get aggregation type of these columns
        ''' </summary>
        Public ReadOnly Property AggregationType As AggregationType
            Get
                Return mAggregationType
            End Get
        End Property

        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return Me.mIsNumeric
            End Get
        End Property

#Region "Column Management"
        ''' <summary>
        ''' Returns True when the view is accepted and False when it is rejected, and a rejected
        ''' view changes nothing. Views that lack the group identity are always rejected.
        ''' </summary>
        Public Function AddColumnView(item As ColumnView) As Boolean
            If item.Identities.Contains(Me.Identity) Then
                ' The first view sets the group's type, aggregation, numeric flag and unit, and
                ' seeds the identity set with all of its identities.
                If mColumns.Count = 0 Then
                    mColumns.Add(item)

                    Me.mColumnType = item.ColumnType
                    Me.mAggregationType = item.AggregationType
                    mIsNumeric = item.IsNumericColumn

                    If TypeOf item.ModelColumn Is MeasureValueColumnBase Then
                        mUnit = CType(item.ModelColumn, MeasureValueColumnBase).Unit
                    End If

                    For Each xID As IdentityBase In item.Identities
                        mIdentities.Add(xID)
                    Next

                    Return True
                End If

                ' Later views must match the type and aggregation fixed by the first view. A
                ' measure view must also have a unit equal to the group's unit, as judged by the
                ' unit type's = operator.
                If item.ColumnType <> Me.ColumnType Then
                    Return False
                Else
                    If item.AggregationType <> Me.AggregationType Then
                        Return False
                    End If

                    If TypeOf item.ModelColumn Is MeasureValueColumnBase Then
                        If Not Me.mUnit = CType(item.ModelColumn, MeasureValueColumnBase).Unit Then
                            Return False
                        End If
                    End If

                    ' A view whose key is already present is rejected, so each column key appears
                    ' at most once in the group.
                    If mColumns.Contains(item.KeyValue) Then
                        Return False
                    Else
                        mColumns.Add(item)
                    End If
                End If
            Else
                Return False
            End If

            ' Narrows the shared identity set to what the new view also carries. For example, {A,
            ' B, C} merged with a view holding {A, C, D} becomes {A, C}. Removals are collected
            ' first because a HashSet cannot be changed while it is being enumerated.
            Dim xRemove As New List(Of IdentityBase)(mIdentities.Count)

            For Each xID As IdentityBase In mIdentities
                If item.Identities.Contains(xID) = False Then
                    xRemove.Add(xID)
                End If
            Next

            For Each xID As IdentityBase In xRemove
                mIdentities.Remove(xID)
            Next

            Return True
        End Function

        ''' <summary>
        ''' Returns False when the view was not a member. Removing a view can widen the shared
        ''' identity set, so the set is rebuilt rather than patched.
        ''' </summary>
        Public Function RemoveColumnView(item As ColumnView) As Boolean
            If mColumns.Remove(item) Then
                ' When the last view leaves, type, aggregation, unit and identities return to
                ' their starting state so a later add can fix new attributes.
                If mColumns.Count = 0 Then
                    mColumnType = ColumnType.Unknown
                    mAggregationType = AggregationType.Unknown
                    mUnit = Nothing
                    mIdentities = New HashSet(Of IdentityBase)
                Else
                    mIdentities = New HashSet(Of IdentityBase)

                    ' The first remaining view seeds the set, and each following view removes the
                    ' identities it lacks, repeating the intersection done in AddColumnView.
                    Dim xFirst As Boolean = True

                    For Each xColumn As ColumnView In mColumns
                        If xFirst Then
                            xFirst = False

                            For Each xID As IdentityBase In xColumn.Identities
                                mIdentities.Add(xID)
                            Next
                        Else
                            Dim xRemove As New List(Of IdentityBase)(mIdentities.Count)

                            For Each xID As IdentityBase In mIdentities
                                If xColumn.Identities.Contains(xID) = False Then
                                    xRemove.Add(xID)
                                End If
                            Next

                            For Each xID As IdentityBase In xRemove
                                mIdentities.Remove(xID)
                            Next
                        End If
                    Next
                End If

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Swaps in a view that has the same key as a stored one. Type, aggregation, unit and
        ''' identities are not checked again, and the shared identity set is left unchanged.
        ''' </summary>
        Public Function UpdateColumnView(item As ColumnView) As Boolean
            If mColumns.Contains(item.KeyValue) = False Then Return False

            mColumns.Replace(item)

            Return True
        End Function

        Public Function ContainsColumnView(item As ColumnView) As Boolean
            Return Me.mColumns.Contains(item)
        End Function

        Public Function ContainsColumnView(key As ColumnKey) As Boolean
            Return Me.mColumns.Contains(key.Value)
        End Function

        ''' <summary>
        ''' Delegates to TryGetColumnViewForTable and hands back the view's underlying model column.
        ''' </summary>
        Public Function TryGetColumnForTable(key As TableKey, ByRef column As ColumnBase) As Boolean
            Dim xColumnView As ColumnView = Nothing

            If TryGetColumnViewForTable(key, xColumnView) Then
                column = xColumnView.ModelColumn

                Return True
            Else
                Return False
            End If
        End Function

        Public Function TryGetColumnViewForTable(key As TableKey, ByRef columnView As ColumnView) As Boolean
            ' Scans the member views in order and returns the first one from the given table. When
            ' nothing matches, the ByRef argument is left unchanged.
            For Each xColumn In mColumns
                If xColumn.TableKey = key Then
                    columnView = xColumn
                    Return True
                End If
            Next

            Return False
        End Function
#End Region

#Region "Property Implementations"
        Public Overrides Function GetHashCode() As Integer
            ' Hashing uses the same identity that Equals compares, so groups with equal identities
            ' land in the same hash bucket.
            Return Me.mIdentity.GetHashCode()
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is RowViewGroupColumn Then
                Return Me.mIdentity.Equals(CType(obj, RowViewGroupColumn).Identity)
            Else
                Return False
            End If
        End Function
#End Region
    End Class
End Namespace
