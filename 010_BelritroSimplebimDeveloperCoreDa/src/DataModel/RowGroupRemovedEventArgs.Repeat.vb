Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace DataModel
    ''' <summary>
    ''' The <see cref="System.EventArgs">event data</see> for the <see cref="TableGroup.GroupRemoved">GroupRemoved</see> event.
    ''' </summary>
    Public Class RowGroupRemovedEventArgs : Inherits EventArgs
        ''' <summary>
        ''' No reference to the removed group is kept. Listeners identify it by Key, and its
        ''' classification, local rows and parent are stored separately.
        ''' </summary>
        Friend Sub New(key As GroupKey, classification As ClassificationBase, localRows As IEnumerable(Of Row), parent As RowGroupBase)
            MyBase.New()
            _Key = key
            _Classification = classification
            ' The localRows are wrapped in a RowCollection once, here. HasLocalRows and LocalRows
            ' read only this collection.
            x_LocalRows = New RowCollection(localRows)
            _Parent = parent
        End Sub

        Private _Key As GroupKey

        ''' <summary>
        ''' The <see cref="GroupKey">key</see> of the <see cref="RowGroup">group</see> that was removed.
        ''' </summary>
        Public ReadOnly Property Key As GroupKey
            Get
                Return _Key
            End Get
        End Property

        Private _Classification As ClassificationBase

        ''' <summary>
        ''' The value indicating whether there is a <see cref="Classification">classification</see> that was removed.
        ''' </summary>
        Public ReadOnly Property HasClassification As Boolean
            Get
                ' The classification is optional and may be Nothing. Check this before using
                ' Classification.
                Return _Classification IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The optional <see cref="ClassificationBase">classification</see> of the
        ''' <see cref="RowGroup">group</see> which was removed.
        ''' </summary>
        Public ReadOnly Property Classification As ClassificationBase
            Get
                Return _Classification
            End Get
        End Property

        Private x_LocalRows As RowCollection

        ''' <summary>
        ''' The value indicating whether there are any
        ''' <see cref="LocalRows">local rows</see> that were removed.
        ''' </summary>
        Public ReadOnly Property HasLocalRows As Boolean
            Get
                Return x_LocalRows.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' The <see cref="Row">local rows</see> whose <see cref="Key">group key</see>
        ''' did not change.
        ''' </summary>
        Public ReadOnly Property LocalRows As RowReadOnlyCollection
            Get
                Return x_LocalRows.AsReadOnly
            End Get
        End Property

        Private _Parent As RowGroupBase

        ''' <summary>
        ''' The parent of the <see cref="RowGroup">group</see>, incase it was removed.
        ''' </summary>
        Public ReadOnly Property Parent As RowGroupBase
            Get
                Return _Parent
            End Get
        End Property
    End Class


End Namespace
