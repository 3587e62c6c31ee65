' Wraps a metric constraint row with two text columns and a data value reference, on top of what
' IfcConstraint provides. The model constructor binds a fresh instance to the metric table through
' the Boolean overload.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcMetric : Inherits IfcConstraint

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(ProtectedStrings.Get(948314))
            SetTable(table, False)
        End Sub

        Public Property Benchmark As String
            Get
                Return GetStringValue(ProtectedStrings.Get(948776))
            End Get
            Set(value As String)
                SetStringValueIfChanged(ProtectedStrings.Get(948776), value)
            End Set
        End Property

        Public Property ValueSource As String
            Get
                Return GetStringValue(ProtectedStrings.Get(948832))
            End Get
            Set(value As String)
                SetStringValueIfChanged(ProtectedStrings.Get(948832), value)
            End Set
        End Property

        Public Property DataValue As Ifc2x3Base
            Get
                ' Returns whatever wrapper the factory builds, with no type check, so callers must
                ' test the concrete type themselves.
                Return Factory.GetWrapper(GetReferencedRow(ProtectedStrings.Get(1282804)))
            End Get
            Set(value As Ifc2x3Base)
                ' value must not be Nothing, as its Row is read directly.
                SetReferencedRow(ProtectedStrings.Get(1282804), value.Row)
            End Set
        End Property
    End Class
End Namespace
