Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Abstract base for ports. It has only Protected constructors, so instances come from a
    ''' concrete subclass that binds its own table.
    ''' </summary>
    Public MustInherit Class IfcPort
        Inherits IfcProduct


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="dummy">Dummy boolean (for overloading)</param>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

#End Region
    End Class
End Namespace
