' Concrete wrapper for a building element part type row, adding only a predefined type string to
' what IfcElementComponentType provides.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcBuildingElementPartType
    Inherits IfcElementComponentType

#Region " Constructors "
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(ENTITIES.IFCBUILDINGELEMENTPARTTYPE)
        Me.SetTable(table, False)
    End Sub
#End Region

#Region " Attributes "

    Public Property PredefinedType As String
        Get
            ' The predefined type is held as a plain string, so no value is checked against a
            ' fixed set here.
            Return Me.GetStringValue(ATTRIBUTES.PredefinedType)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(ATTRIBUTES.PredefinedType, value)
        End Set
    End Property

#End Region

End Class
End Namespace
