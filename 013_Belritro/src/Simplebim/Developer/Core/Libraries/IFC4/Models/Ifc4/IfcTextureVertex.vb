' Wraps a row of the "TEXTUREVRTX" table and exposes its "CRDNTS" column as a list of doubles,
' read and written whole through the base class's double-list helpers.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTextureVertex
    Inherits IfcPresentationItem
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(true)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TEXTUREVRTX")
        Me.SetTable(table, false)
    End Sub
    
    Public Property Coordinates As System.Collections.Generic.List(Of Double)
        Get
            ' No count or range is enforced here; whatever list the base returns is passed on.
            Return Me.GetDoubleValueList("CRDNTS")
        End Get
        Set
            Me.SetDoubleValueList("CRDNTS", value)
        End Set
    End Property
End Class
End Namespace
