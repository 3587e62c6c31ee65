Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' An abstract supertype of:
    '''Schema.IfcCartesianPoint
    '''Schema.IfcPointOnCurve
    '''Schema.IfcPointOnSurface
    ''' </summary>
    Public MustInherit Class IfcPoint
        Inherits IfcGeometricRepresentationItem


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Protected Sub New(ByVal row As Row)
            ' The constructor is Protected and the class is MustInherit, so point rows are only
            ' wrapped through a concrete subclass.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="dummy">Dummy boolean (for overloading)</param>
        Protected Sub New(ByVal dummy As Boolean)
            ' There is no model constructor here; the concrete subclass chooses the table after
            ' calling this overload.
            MyBase.New(dummy)
        End Sub

#End Region
    End Class
End Namespace
