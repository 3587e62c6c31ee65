' Extends the element-connection wrapper with two string columns for the connection types at each
' end. The three inherited references come from IfcRelConnectsElements. The model constructor
' binds to this subclass's own table through the parent's protected Boolean constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelConnectsPathElements
    Inherits IfcRelConnectsElements

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      ' MyBase.New(True) resolves to IfcRelConnectsElements' protected constructor, so the
      ' parent's table binding is skipped. Only this type's table is set.
      MyBase.New(True)
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelConnectsPathElements)
      SetTable(table, False)
    End Sub

    Public Property RelatedConnectionType As String
      Get
        ' The value is read as a string column. No check is made here against any fixed list of
        ' connection types.
        Return GetStringValue(Ifc2x3ColumnNames.IfcRelConnectsPathElements_RelatedConnectionType)
      End Get
      Set(ByVal value As String)
        ' Writes go through SetStringValueIfChanged rather than a plain setter, for both string
        ' properties of this class.
        SetStringValueIfChanged(Ifc2x3ColumnNames.IfcRelConnectsPathElements_RelatedConnectionType, value)
      End Set
    End Property

    Public Property RelatingConnectionType As String
      Get
        Return GetStringValue(Ifc2x3ColumnNames.IfcRelConnectsPathElements_RelatingConnectionType)
      End Get
      Set(ByVal value As String)
        SetStringValueIfChanged(Ifc2x3ColumnNames.IfcRelConnectsPathElements_RelatingConnectionType, value)
      End Set
    End Property

  End Class
End Namespace
