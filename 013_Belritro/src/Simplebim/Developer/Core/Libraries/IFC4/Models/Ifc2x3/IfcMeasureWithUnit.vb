' Wraps a measure row and exposes its unit component as a generic wrapper. The model constructor
' looks up a table by a key from ProtectedStrings and binds this new instance to it.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcMeasureWithUnit : Inherits Ifc2x3Base
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New()
            Dim table = model.Tables(ProtectedStrings.Get(947632))
            SetTable(table, False)
        End Sub

        Public Property UnitComponent As Ifc2x3Base
            Get
                ' No type filter is applied: whatever the factory builds for the referenced row is
                ' returned.
                Return Factory.GetWrapper(GetReferencedRow(ProtectedStrings.Get(947770)))
            End Get
            Set(value As Ifc2x3Base)
                SetReferencedRow(ProtectedStrings.Get(947770), value.Row)
            End Set
        End Property
    End Class
End Namespace
