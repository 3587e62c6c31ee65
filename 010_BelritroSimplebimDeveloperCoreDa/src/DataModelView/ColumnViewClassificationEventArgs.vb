' Carries the data for an event in which a classification was added to or removed from a set of
' column views, and a single stored flag decides which of those two cases applies.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' EventArgs pro V Classifikace na sloupcích
    ''' </summary>
    Public NotInheritable Class ColumnViewClassificationEventArgs
        Inherits EventArgs

        Private ReadOnly _classification As ClassificationBase
        Private ReadOnly _columns As ColumnViewCollection
        Private ReadOnly _added As Boolean

        ''' <summary>
        ''' The constructor is Friend, so only code in this assembly can create these args, and it
        ''' stores its arguments as given without checking for null.
        ''' </summary>
        Friend Sub New(classification As ClassificationBase, columns As ColumnViewCollection, added As Boolean)
            MyBase.New
            _classification = classification
            _columns = columns
            _added = added
        End Sub

#Region "Public Properties"

        Public ReadOnly Property Classification As ClassificationBase
            Get
                Return _classification
            End Get
        End Property

        Public ReadOnly Property Columns As ColumnViewCollection
            Get
                Return _columns
            End Get
        End Property

        Public ReadOnly Property ClassificationWasAdded As Boolean
            Get
                Return _added
            End Get
        End Property

        ''' <summary>
        ''' This is the negation of the same flag as ClassificationWasAdded, so exactly one of the
        ''' two properties is True.
        ''' </summary>
        Public ReadOnly Property ClassificationWasRemoved As Boolean
            Get
                Return Not _added
            End Get
        End Property
#End Region

    End Class

End Namespace
