Imports Belritro.Simplebim.Developer.Core.DataCube.CoreHelper.Globalization

Namespace Results

#Region " TableRowInfos "

    ''' <summary>
    ''' Contains the rows of a table.
    ''' </summary>
    Public Class TableRowInfos
        Inherits TableRowInfosBase

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="TableRowInfos"/>.
        ''' </summary>
        Friend Sub New()
            ' Friend constructor: only this assembly creates row collections.
            MyBase.New
            Return
        End Sub

#End Region

    End Class

#End Region

End Namespace
