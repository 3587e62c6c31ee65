' Wraps one row of the model table keyed "TEXTSTYLNSDFNTPD" and exposes two of its referenced rows
' as wrapper objects. One constructor adopts an existing row; the other binds a new instance to
' that table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTextStyleForDefinedFont
    Inherits IfcPresentationItem
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(true)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TEXTSTYLNSDFNTPD")
        Me.SetTable(table, false)
    End Sub
    
    Public Property Colour As Ifc4Base
        Get
            ' Returns whatever wrapper Factory builds for the row referenced in column "CLR". It
            ' is typed only as Ifc4Base, so callers must check the concrete type.
            Return Factory.GetWrapper(Me.GetReferencedRow("CLR"))
        End Get
        Set
            Me.SetReferencedRow("CLR", value.Row)
        End Set
    End Property
    
    Public Property BackgroundColour As Ifc4Base
        Get
            Return Factory.GetWrapper(Me.GetReferencedRow("STYLPAD"))
        End Get
        Set
            Me.SetReferencedRow("STYLPAD", value.Row)
        End Set
    End Property
End Class
End Namespace
