Namespace DataModelView

#Region "Classification Added/Removed Event Args"
    ''' <summary>
    ''' The EventArgs for the TablesView.ColumnsClassificationAddedAction and TablesView.ColumnsClassificationRemovedAction
    ''' events.
    ''' </summary>
    Public NotInheritable Class ColumnViewClassificationEventArgs
        Inherits EventArgs

        Dim _classification As Belritro.simplebim.Developer.Core.DataCube.Identification.ClassificationBase
        Dim _columns As ColumnViewCollection
        ''' <summary>
        ''' One flag backs both ClassificationWasAdded and ClassificationWasRemoved, so exactly one
        ''' of the two is always True.
        ''' </summary>
        Dim _added As Boolean

        ''' <summary>
        ''' Values are stored as passed, without checks, so Classification and Columns return
        ''' whatever the caller supplied, Nothing included.
        ''' </summary>
        Public Sub New(ByVal classification As Belritro.simplebim.Developer.Core.DataCube.Identification.ClassificationBase,
                       ByVal columns As ColumnViewCollection,
                       ByVal added As Boolean)

            MyBase.New()
            Me._classification = classification
            Me._columns = columns
            Me._added = added

        End Sub


        ''' <summary>
        ''' Gets the classification added to or removed from the ColumnViewCollection.
        ''' </summary>
        Public ReadOnly Property Classification As Belritro.simplebim.Developer.Core.DataCube.Identification.ClassificationBase
            Get
                Return Me._classification
            End Get
        End Property
        ''' <summary>
        ''' Gets the collection of added or removed ColumnViews.
        ''' </summary>
        Public ReadOnly Property Columns() As ColumnViewCollection
            Get
                Return Me._columns
            End Get
        End Property
        ''' <summary>
        ''' Returns True if the classification was added to the ColumnViewCollection.
        ''' </summary>
        Public ReadOnly Property ClassificationWasAdded() As Boolean
            Get
                Return Me._added
            End Get
        End Property
        ''' <summary>
        ''' Returns True if the classification was removed from the ColumnViewCollection.
        ''' </summary>
        Public ReadOnly Property ClassificationWasRemoved() As Boolean
            Get
                ' This is derived from the same flag rather than stored, so it can never disagree
                ' with ClassificationWasAdded.
                Return (Not Me._added)
            End Get
        End Property

    End Class
#End Region

End Namespace
