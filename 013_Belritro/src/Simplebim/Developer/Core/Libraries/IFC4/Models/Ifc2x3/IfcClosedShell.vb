' Wraps a row as a closed shell; it adds no attributes to IfcConnectedFaceSet, and its model
' constructor attaches to table 39 after running the base's Boolean constructor.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcClosedShell
Inherits IfcConnectedFaceSet

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCLOSEDSHELL: SUBTYPE OF (IFCCONNECTEDFACESET);
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(39)
        SetTable(table, False)
    End Sub
#End Region

End Class
End Namespace
