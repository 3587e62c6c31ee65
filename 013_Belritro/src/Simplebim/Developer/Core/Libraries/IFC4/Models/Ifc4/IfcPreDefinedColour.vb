Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''A type that captures the identification of predefined colours.
    ''' </summary>
    Public MustInherit Class IfcPreDefinedColour
        Inherits IfcPreDefinedItem


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Protected Sub New(ByVal row As Row)
            ' Only concrete subclasses can wrap a row, since this class is MustInherit.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="dummy">Dummy boolean (for overloading)</param>
        Protected Sub New(ByVal dummy As Boolean)
            ' No model constructor here; the concrete subclass picks the table.
            MyBase.New(dummy)
        End Sub

#End Region
    End Class
End Namespace
