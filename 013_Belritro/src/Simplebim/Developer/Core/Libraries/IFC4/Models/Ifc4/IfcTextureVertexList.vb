' Wraps a row of the "TXTRVRTLST" table with one property: a flat list of doubles in column
' "TXCRDSLST".
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTextureVertexList
    Inherits IfcPresentationItem
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(true)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TXTRVRTLST")
        Me.SetTable(table, false)
    End Sub
    
    ''' <summary>
    ''' The numbers sit in one flat list with no grouping or length check here, so any structure
    ''' among them is left to callers. The list is read and written whole.
    ''' </summary>
    Public Property TexCoordsList As System.Collections.Generic.List(Of Double)
        Get
            Return Me.GetDoubleValueList("TXCRDSLST")
        End Get
        Set
            Me.SetDoubleValueList("TXCRDSLST", value)
        End Set
    End Property
End Class
End Namespace
