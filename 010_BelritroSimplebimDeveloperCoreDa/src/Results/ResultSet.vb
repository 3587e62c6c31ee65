Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    ''' <summary>
    ''' Contains the result values as list of <see cref="ResultValue" /> objects.
    ''' </summary>
    Public Class ResultSet
        Inherits ResultSetBase(Of ResultValue)

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="ResultSet" />.
        ''' </summary>
        Public Sub New()
            ' Concrete set of ResultValue items; the base constructor creates the empty value
            ' collection.
            MyBase.New
        End Sub

#End Region

    End Class

End Namespace
