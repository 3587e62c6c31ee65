Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Concrete base wrapper for distribution elements. It can wrap an existing row or be created
    ''' against the model's entity table.
    ''' </summary>
    Public Class IfcDistributionElement
        Inherits IfcElement

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' This constructor is needed to hide the pseudo default constructor
        ''' </summary>
        ''' <param name="dummy"></param>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub


        ''' <summary>
        ''' This creates a new object in given table.
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As Model)
            ' The row-less base constructor runs first. The table is attached by SetTable only
            ' after that.
            MyBase.New(True)
            Dim table = model.Tables(ENTITY_TABLE_INDEX)
            SetTable(table, False)
        End Sub
    End Class
End Namespace
