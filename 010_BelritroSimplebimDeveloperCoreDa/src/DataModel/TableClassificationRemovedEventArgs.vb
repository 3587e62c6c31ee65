Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    ''' <summary>
    ''' Definiert die <see cref="System.EventArgs" /> welche für das <see cref="Table">Table-Objekt</see> notwendig sind..
    ''' </summary>
    Public Class TableClassificationRemovedEventArgs : Inherits EventArgs
        ''' <summary>
        ''' Erstellt eine Instanz von <see cref="TableClassificationRemovedEventArgs">TableClassificationRemovedEventArgs</see>.
        ''' </summary>
        ''' <param name="item">Die zu übergebende <see cref="Table">Tabelle</see>.</param>
        Friend Sub New(item As Table, classification As ClassificationBase)
            ' Neither argument is checked for Nothing. Table and Classification return exactly
            ' what the raiser passed in.
            _Table = item
            _Classification = classification
        End Sub

        ''' <summary>
        ''' Only the constructor assigns this field, so the table stays fixed for the life of the
        ''' event data.
        ''' </summary>
        Private _Table As Table

        ''' <summary>
        ''' Die zu übergebende <see cref="Table">Tabelle</see>.
        ''' </summary>
        Public ReadOnly Property Table As Table
            Get
                Return _Table
            End Get
        End Property

        Private _Classification As ClassificationBase

        ''' <summary>
        ''' The <see cref="Identification.ClassificationBase">classification</see> which was removed.
        ''' </summary>
        Public ReadOnly Property Classification As ClassificationBase
            Get
                Return _Classification
            End Get
        End Property
    End Class


End Namespace
