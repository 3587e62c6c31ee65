Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModelView

    ''' <summary>
    ''' Refers to a column of rows defined by a RowDimension.
    ''' </summary>
    <DebuggerDisplay("Name = {name}")>
    Public Class RowViewGroupColumn

        ' __Private Fields__
        Private properIdentity As IdentityBase
        Private properColumnViews As New ColumnViewCollection
        Private properColumnType As ColumnType = ColumnType.unknown
        Private properIsNumeric As Boolean
        Private properUnit As UnitDefinitionBase
        Private properAggregationType As AggregationType = AggregationType.unknown

        ''' <summary>
        ''' Creates a new instance of this class and initializes it using the given argument.
        ''' </summary>
        Public Sub New(ByVal identity As IdentityBase)

            properIdentity = identity

        End Sub

        Public Sub New(ByVal identity As IdentityBase, ByVal column As ColumnView)
            ' The result of AddColumnView is ignored, so a view that fails its checks leaves the
            ' new column empty.
            Call Me.New(identity)
            Call Me.AddColumnView(column)
        End Sub

        ''' <summary>
        ''' The key of the column.
        ''' </summary>
        Public ReadOnly Property Key As Integer
            Get
                Return properIdentity.Key.Value
            End Get
        End Property
        ''' <summary>
        ''' The identity of the column.
        ''' </summary>
        Public ReadOnly Property Identity As IdentityBase
            Get
                Return properIdentity
            End Get
        End Property

        ''' <summary>
        ''' Get's the name of the column.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return CStr(properIdentity.Name)
            End Get
        End Property

        ''' <summary>
        ''' The number of ColumnViews contained by this instance.
        ''' </summary>
        Public ReadOnly Property ColumnCount As Integer
            Get
                Return properColumnViews.Count
            End Get
        End Property

        ''' <summary>
        ''' Gets a read-only collection of the ColumnView instances contained by this collection.
        ''' </summary>
        Public ReadOnly Property ColumnViews As ColumnViewReadOnlyCollection
            Get
                ' A new read-only wrapper is returned on each read.
                Return New ColumnViewReadOnlyCollection(properColumnViews)
            End Get
        End Property

        ''' <summary>
        ''' Gets the column type of the column.
        ''' </summary>
        Public ReadOnly Property ColumnType As ColumnType
            Get
                Return properColumnType
            End Get
        End Property

        ''' <summary>
        ''' Gets the unit of the column.
        ''' </summary>
        Public ReadOnly Property Unit As UnitDefinitionBase
            Get
                Return properUnit
            End Get
        End Property

        Public ReadOnly Property UnitType As UnitType
            Get
                ' With no unit set, the zero value of UnitType is returned.
                If properUnit Is Nothing Then Return 0
                Return properUnit.UnitType
            End Get
        End Property

        Public ReadOnly Property AggregationType As AggregationType
            Get
                Return properAggregationType
            End Get
        End Property

        ''' <summary>
        ''' Gets the value indicating if the column contains numeric data.
        ''' </summary>
        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return properIsNumeric
            End Get
        End Property

        ''' <summary>
        ''' Adds a ColumnView to the column. Returns True if success, else returns false.
        ''' </summary>
        ''' <param name="item">The ColumnView to be added to the column.</param>
        Public Function AddColumnView(ByVal item As ColumnView) As Boolean
            ' A view is accepted only if it carries this column's identity; otherwise nothing
            ' changes.
            If Not item.Identities.Contains(Me.Identity) Then Return False
            ' The first view fixes the column type, aggregation, numeric flag and, for measure
            ' columns, the unit that every later view must match.
            If properColumnViews.Count = 0 Then
                properColumnViews.Add(item)
                properColumnType = item.ColumnType
                properAggregationType = item.AggregationType
                properIsNumeric = item.IsNumericColumn
                If TypeOf item.ModelColumn Is MeasureValueColumnBase Then
                    properUnit = DirectCast(item.ModelColumn, MeasureValueColumnBase).Unit
                End If
                Return True
            End If
            If item.ColumnType <> Me.ColumnType Then Return False
            If item.AggregationType <> Me.AggregationType Then Return False
            ' The unit is compared only when the new view is a measure column; other views skip
            ' this check.
            If TypeOf item.ModelColumn Is MeasureValueColumnBase Then
                If Not (properUnit = DirectCast(item.ModelColumn, MeasureValueColumnBase).Unit) Then Return False
            End If
            ' Duplicate keys are rejected only after the compatibility checks pass, so False alone
            ' does not tell which rule failed.
            If properColumnViews.ContainsKey(item.Key) Then Return False
            properColumnViews.Add(item)
            Return True
        End Function

        ''' <summary>
        ''' Removes the ColumnView from the column. Returns true if success, else returns false.
        ''' </summary>
        Public Function RemoveColumnView(ByVal item As ColumnView) As Boolean
            If properColumnViews.Remove(item) Then
                ' Once the last view is gone, type and aggregation return to unknown so the next
                ' added view sets them afresh.
                If properColumnViews.Count = 0 Then
                    properColumnType = ColumnType.unknown
                    properAggregationType = AggregationType.Unknown
                    properUnit = Nothing
                End If
                Return True
            End If
            Return False
        End Function

        Public Function UpdateColumnView(ByVal item As ColumnView) As Boolean
            ' Only a view already stored under the same key is replaced; the type, aggregation and
            ' unit checks of AddColumnView are not applied here.
            If properColumnViews.ContainsKey(item.Key) Then
                properColumnViews(item.Key) = item
                Return True
            End If
            Return False
        End Function

        Public Function ContainsColumnView(ByVal item As ColumnView) As Boolean
            Return properColumnViews.Contains(item)
        End Function

        Public Function ContainsColumnView(ByVal key As ColumnKey) As Boolean
            Return properColumnViews.ContainsKey(key)
        End Function

        ''' <summary>
        ''' Equality and hashing use only the identity, so two columns with the same identity are
        ''' equal whatever views they hold.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return properIdentity.GetHashCode
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is RowViewGroupColumn Then
                Dim other As RowViewGroupColumn = DirectCast(obj, RowViewGroupColumn)
                Return properIdentity.Equals(other.Identity)
            End If
            Return False
        End Function

    End Class
End Namespace
