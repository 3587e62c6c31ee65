' Wraps a loop row and adds no properties. It offers only three constructor paths: an existing
' row, a protected pass-through for subclasses, and attachment to the model's loop table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.FactoryIfc4
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcLoop
        Inherits IfcTopologicalRepresentationItem

        Public Sub New(ByVal row As Row)

            MyBase.New(row)

        End Sub

        ''' <summary>
        ''' This constructor is protected so that derived loop classes can forward the flag and then
        ''' attach their own table.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)

            MyBase.New(dummy)

        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New(True)
            Dim table As Table = model.Tables(IfcLoopTable)
            SetTable(table, False)

        End Sub

    End Class

End Namespace
