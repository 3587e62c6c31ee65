' Wraps an IfcPlane entity, which adds no attributes of its own. The class therefore supplies only
' the two constructors, with the Model one binding to the IfcPlane table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPlane
    ''' 
    '''     IfcPlane
    '''     SUBTYPE OF (IfcElementarySurface);
    ''' 
    ''' </summary>
    Public Class IfcPlane
        Inherits IfcElementarySurface

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPlane)
            SetTable(table, False)
        End Sub


    End Class
End Namespace
