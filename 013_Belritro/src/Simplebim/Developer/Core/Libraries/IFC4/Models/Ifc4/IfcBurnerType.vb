' Represents a burner type row whose predefined type is a string column keyed by
' ATTR.D12_BurnerTypePredefinedType.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcBurnerType
        Inherits IfcEnergyConversionDeviceType

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' MyBase.New(True) must run first. SetTable then ties the object to the table that this
        ''' model holds under LANG.ID_TABLE_IFCBURNERTYPE.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(LANG.ID_TABLE_IFCBURNERTYPE)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(ATTR.D12_BurnerTypePredefinedType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(ATTR.D12_BurnerTypePredefinedType, value)
            End Set
        End Property

    End Class
End Namespace
