' Packages a classification, the affected rows and an add-or-remove flag for handlers of a row
' view classification event, with every value set once by the constructor.
Namespace DataModelView

''' <summary>
''' Provides data for a row view classification event
''' </summary>
Public NotInheritable Class RowViewClassificationEventArgs
    Inherits EventArgs

    Private _classification As Belritro.Simplebim.Developer.Core.DataCube.Identification.ClassificationBase
    Private _rows As RowViewCollection
    ''' <summary>
    ''' This one flag backs both ClassificationWasAdded and ClassificationWasRemoved, so exactly one
    ''' of them is true.
    ''' </summary>
    Private _added As Boolean

    ''' <summary>
    ''' Friend, so only code in this assembly can create these arguments.
    ''' </summary>
    Friend Sub New(ByVal classification As Belritro.Simplebim.Developer.Core.DataCube.Identification.ClassificationBase, ByVal rows As RowViewCollection, ByVal added As Boolean)
        _classification = classification
        _rows = rows
        _added = added
    End Sub

    Public ReadOnly Property Classification As Belritro.Simplebim.Developer.Core.DataCube.Identification.ClassificationBase
        Get
            Return _classification
        End Get
    End Property

    Public ReadOnly Property Rows As RowViewCollection
        Get
            Return _rows
        End Get
    End Property

    Public ReadOnly Property ClassificationWasAdded As Boolean
        Get
            Return _added
        End Get
    End Property

    ''' <summary>
    ''' Computed as Not _added, so there is no neither-added-nor-removed state.
    ''' </summary>
    Public ReadOnly Property ClassificationWasRemoved As Boolean
        Get
            Return Not _added
        End Get
    End Property

End Class

End Namespace
