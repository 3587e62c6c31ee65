' Wraps an IfcIrregularTimeSeriesValue row whose TimeStamp column references another row, handed
' back as a plain Ifc2x3Base wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcIrregularTimeSeriesValue
    Inherits Ifc2x3Base
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
Sub New(ByVal model As Model)
        MyBase.New()
        Dim table As Table = model.Tables("IfcIrregularTimeSeriesValue")
        Me.SetTable(table, False)
    End Sub
    Public Property TimeStamp As Ifc2x3Base
        Get
            ' No type check is made here; the setter needs a non-Nothing value because it reads
            ' value.Row.
            Return Factory.GetWrapper(MyBase.GetReferencedRow("TimeStamp"))
        End Get
        Set(value As Ifc2x3Base)
            MyBase.SetReferencedRow("TimeStamp", value.Row)
        End Set
    End Property
End Class
End Namespace
