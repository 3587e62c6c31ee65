Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <remarks>
    ''' - Definition from IAI:
    ''' The IfcLShapeProfileDef is a parameterized profile definition to describe a standard or non-standard L-section.
    ''' </remarks>
    ''' <sincever>1.3</sincever>
    Public Class IfcLShapeProfileDef
        Inherits IfcParameterizedProfileDef

        ''' <summary>
        ''' Creates a wrapper object using a row returned by the Core.DataCube package.
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates a new, unregistered instance. Use Registry.Add() after
        ''' setting the properties to add this instance to the DataModel.
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' Starts table-less and then attaches the IfcLShapeProfileDef table. This class
            ' declares no attributes of its own; any it has are inherited from
            ' IfcParameterizedProfileDef.
            MyBase.New(True)
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcLShapeProfileDef)
            SetTable(tbl, False)
        End Sub

    End Class
End Namespace
