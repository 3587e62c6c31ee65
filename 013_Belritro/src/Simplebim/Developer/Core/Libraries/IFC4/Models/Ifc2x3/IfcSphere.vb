Imports DM = Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Adds no attributes. Everything it stores comes from IfcCsgPrimitive3D and its bases.
    ''' </summary>
    Public Class IfcSphere
        Inherits IfcCsgPrimitive3D


#Region "Entity Property"
#End Region

        ''' <summary>
        ''' This constructor is used by Factory method only
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As DM.Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' This constructor is used to create an instance from the scratch
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As DM.Model)
            MyBase.New(True)
            ' The dummy base build runs first, then the instance is bound to the "IfcSphere"
            ' table.
            Dim table = model.Tables.Item("IfcSphere")
            SetTable(table, False)
        End Sub

    End Class
End Namespace
