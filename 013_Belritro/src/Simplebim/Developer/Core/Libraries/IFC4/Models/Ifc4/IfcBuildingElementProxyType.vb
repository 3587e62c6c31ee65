' Represents a building element proxy type row and exposes its predefined type as a string column
' keyed by ATTR.D12_BuildingElementProxyType.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcBuildingElementProxyType
        Inherits IfcBuildingElementType

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Builds an instance for the model in two steps. The base constructor runs first with
        ''' True, then SetTable attaches the table found under the LANG key.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(LANG.ID_TABLE_IFCBUILDINGELEMENTPROXYTYPE)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(ATTR.D12_BuildingElementProxyType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(ATTR.D12_BuildingElementProxyType, value)
            End Set
        End Property

    End Class
End Namespace
