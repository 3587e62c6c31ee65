Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A loop is a connected set of edges or vertices.
    ''' </summary>
    ''' <sincever>1.3</sincever>
    ''' <UsedIn>IfcFace</UsedIn>
    Public Class IfcLoop
        Inherits IfcTopologicalRepresentationItem

        ''' <summary>
        ''' Creates a wrapper object using a row returned by the Core.DataCube package.
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates an IfcLoop wrapper without a table.
        ''' </summary>
        ''' <param name="dummy"></param>
        Protected Sub New(dummy As Boolean)
            ' Protected, so only subclasses can build a loop wrapper that has no table yet.
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' Creates a new, unregistered instance. Use Registry.Add() after
        ''' setting the properties to add this instance to the DataModel.
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' Starts table-less and then SetTable attaches the IfcLoop table, because there is no
            ' row to hand to the row constructor.
            MyBase.New(True)
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcLoop)
            SetTable(tbl, False)
        End Sub

    End Class
End Namespace
