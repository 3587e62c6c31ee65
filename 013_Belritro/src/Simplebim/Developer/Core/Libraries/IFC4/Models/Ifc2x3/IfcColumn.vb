' Wraps a row as a column; it adds no attributes to IfcBuildingElement, and its model constructor
' attaches to table 47 after running the base's Boolean constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcColumn
Inherits IfcBuildingElement

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCOLUMN: SUBTYPE OF (IFCBUILDINGELEMENT);
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(47)
        SetTable(table, False)
    End Sub
#End Region

End Class
End Namespace
