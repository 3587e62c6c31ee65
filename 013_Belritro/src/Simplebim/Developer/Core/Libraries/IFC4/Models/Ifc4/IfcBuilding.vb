' Wraps a model row as a building, adding two elevation measures and a reference to a postal
' address row to the inherited spatial structure attributes, all kept on the backing row.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcBuilding
    Inherits IfcSpatialStructureElement


#Region " Constructors "
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(ENTITIES.IFCBUILDING)
        Me.SetTable(table, False)
    End Sub
#End Region

#Region " Attributes "
    Public Property ElevationOfRefHeight As Double?
        Get
            Return Me.GetMeasureValue(ATTRIBUTES.ELEVATIONOFREFHEIGHT)
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged(ATTRIBUTES.ELEVATIONOFREFHEIGHT, value)
        End Set
    End Property

    Public Property ElevationOfTerrain As Double?
        Get
            Return Me.GetMeasureValue(ATTRIBUTES.ELEVATIONOFTERRAIN)
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged(ATTRIBUTES.ELEVATIONOFTERRAIN, value)
        End Set
    End Property

    Public Property BuildingAddress As IfcPostalAddress
        Get
            ' Returns Nothing when the referenced row does not wrap to an IfcPostalAddress.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow(ATTRIBUTES.BUILDINGADDRESS)), IfcPostalAddress)
        End Get
        Set(value As IfcPostalAddress)
            ' Only the address's Row is stored, so value must not be Nothing.
            Me.SetReferencedRow(ATTRIBUTES.BUILDINGADDRESS, value.Row)
        End Set
    End Property
#End Region

End Class
End Namespace
