Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRoofType
    Inherits IfcBuildingElementType


    ''' <summary>Instantiate IfcRoofType wrapper using data from a Row, usually supplied by a instance IfcRoofType component</summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    ''' <summary>Instantiate IfcRoofType wrapper using default values, used to create new instance of component IfcRoofType</summary>
    Public Sub New(model As Model)
        ' True only selects the base constructor that takes no row. The IfcRoofType table is bound
        ' right after, before any attribute is used.
        MyBase.New(True)
        Dim table As Table = model.Tables(TableNames.IfcRoofType)
        SetTable(table, False)
    End Sub

    'region Properties

    Public Property PredefinedType As String
        Get
            Return GetStringValue(AttributeNames.PredefinedType)
        End Get
        Set(value As String)
            ' Written as given, with no check against an enum.
            SetStringValueIfChanged(AttributeNames.PredefinedType, value)
        End Set
    End Property

    'endregion

End Class
End Namespace
