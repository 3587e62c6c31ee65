Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    ''' <summary>
    ''' Defines the <see cref="System.EventArgs" /> required for the
    ''' <see cref="Table.ClassificationAdded">ClassificationAdded</see> event.
    ''' </summary>
    Public Class TableClassificationAddedEventArgs : Inherits EventArgs

        ''' <summary>
        ''' Instanciates a new event argument instance.
        ''' </summary>
        ''' <param name="item">The <see cref="Table">Table</see> to which the <see cref="Identification.ClassificationBase">classification</see> was added.</param>
        ''' <param name="classification">The added <see cref="Identification.ClassificationBase">classification</see>.</param>
        Friend Sub New(item As Table, classification As ClassificationBase)
            ' Both values are stored as passed, with no Nothing check. Listeners receive the same
            ' Table and ClassificationBase instances the raiser supplied.
            _Table = item
            _Classification = classification
        End Sub

        ''' <summary>
        ''' Only the constructor writes this field and the classification field, so the pair cannot
        ''' change while listeners run.
        ''' </summary>
        Private _Table As Table

        ''' <summary>
        ''' The <see cref="Table">Table</see> to which the <see cref="Identification.ClassificationBase">classification</see> was added.
        ''' </summary>
        Public ReadOnly Property Table As Table
            Get
                Return _Table
            End Get
        End Property

        Private _Classification As ClassificationBase

        ''' <summary>
        ''' The <see cref="Identification.ClassificationBase">classification</see> which was added.
        ''' </summary>
        Public ReadOnly Property Classification As ClassificationBase
            Get
                Return _Classification
            End Get
        End Property
    End Class

End Namespace
