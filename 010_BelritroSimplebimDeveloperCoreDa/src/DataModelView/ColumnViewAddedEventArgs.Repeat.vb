Namespace DataModelView

    ''' <summary>
    ''' The EventArgs for the ColumnsInScopeAddedAction, ColumnsInScopeRemovedAction, ColumnsInScopeAdded, and
    ''' ColumnsInScopeRemoved events.
    ''' </summary>
    Public Class ColumnViewAddedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' These fields are set once in the constructor and exposed only through read-only
        ''' properties, so the args cannot change after they are raised.
        ''' </summary>
        Dim _tablekey As Belritro.simplebim.Developer.Core.DataCube.Identification.TableKey
        Dim _columnkey As Belritro.simplebim.Developer.Core.DataCube.Identification.ColumnKey
        ''' <summary>
        ''' This holds the filter state captured when the args were built. It is not recomputed if
        ''' the column's filter changes later.
        ''' </summary>
        Dim _isFilteredin As Boolean

        ''' <summary>
        ''' Friend, so only code in this assembly can create these args. The keys are stored without
        ''' validation.
        ''' </summary>
        Friend Sub New(tableKey As Belritro.simplebim.Developer.Core.DataCube.Identification.TableKey,
                       columnKey As Belritro.simplebim.Developer.Core.DataCube.Identification.ColumnKey,
                       isFilteredIn As Boolean)

            MyBase.New()

            Me._tablekey = tableKey
            Me._columnkey = columnKey
            Me._isFilteredin = isFilteredIn

        End Sub

        ''' <summary>
        ''' Gets the TableKey of the table to which the added or removed ColumnView belongs.
        ''' </summary>
        Public ReadOnly Property TableKey() As Belritro.simplebim.Developer.Core.DataCube.Identification.TableKey
            Get
                Return Me._tablekey
            End Get
        End Property
        ''' <summary>
        ''' Gets the ColumnKey that identifies the added or removed ColumnView.
        ''' </summary>
        Public ReadOnly Property ColumnKey() As Belritro.simplebim.Developer.Core.DataCube.Identification.ColumnKey
            Get
                Return Me._columnkey
            End Get
        End Property
        ''' <summary>
        ''' Gets True if the added or removed ColumnView is filtered-in.
        ''' </summary>
        Public ReadOnly Property IsFilteredIn() As Boolean
            Get
                Return Me._isFilteredin
            End Get
        End Property

    End Class

End Namespace
