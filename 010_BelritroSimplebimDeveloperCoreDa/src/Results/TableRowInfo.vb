Imports Belritro.Simplebim.Developer.Core.DataCube.CoreHelper.Globalization

Namespace Results

    ''' <summary>
    ''' Describes a row of a table.
    ''' </summary>
    Public Class TableRowInfo
        Inherits TableRowInfoBase

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="TableRowInfoBase"/>.
        ''' </summary>
        ''' <param name="index">Represents the position of the related item within the collection.</param>
        Friend Sub New(ByVal index As Int32)
            MyBase.New
            With Me
                ' Tag starts as Nothing, and index is the item's position in its collection.
                ._Tag = Nothing
                ._Index = index
            End With
        End Sub

#End Region

    End Class

End Namespace
