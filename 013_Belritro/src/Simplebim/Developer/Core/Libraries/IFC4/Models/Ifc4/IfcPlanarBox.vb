' Wraps an IfcPlanarBox, an IfcPlanarExtent that adds a Placement reference to another row of the
' model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPlanarBox
    ''' 
    '''     IfcPlanarBox
    '''     SUBTYPE OF (IfcPlanarExtent);
    '''     Placement : IfcAxis2Placement;
    ''' 
    ''' </summary>
    Public Class IfcPlanarBox
        Inherits IfcPlanarExtent

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' MyBase.New(True) resolves to IfcPlanarExtent's protected Boolean constructor, not
            ' its Model constructor, so only the IfcPlanarBox table is selected.
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPlanarBox)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Attribute Placement : IfcAxis2Placement
        ''' </summary>
        Public Property Placement() As Ifc4Base
            get
                 ' Returned as Ifc4Base without a cast, so whatever wrapper Factory makes for the
                 ' referenced row comes back. Callers must test for the placement kind they
                 ' expect.
                 Return Factory.GetWrapper(GetReferencedRow(ModelSchema.IfcPlanarBoxPlacement))
            end get
            set(value As Ifc4Base)
                SetReferencedRow(ModelSchema.IfcPlanarBoxPlacement, value.Row)
            end set
        End Property


    End Class
End Namespace
