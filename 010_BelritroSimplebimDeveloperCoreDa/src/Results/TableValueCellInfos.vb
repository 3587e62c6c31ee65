Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Globalization

Namespace Results

#Region " TableValueCellInfos "

    ''' <summary>
    ''' Contains the cells of a row of a table.
    ''' </summary>
    Public NotInheritable Class TableValueCellInfos
        Inherits TableValueCellInfosBase

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="TableValueCellInfos"/>.
        ''' </summary>
        Friend Sub New()
            ' Friend constructor: only this assembly creates cell collections.
            MyBase.New
        End Sub

#End Region

    End Class

#End Region

End Namespace
