' Represents a burner row. The Row constructor wraps an existing record, while the Model
' constructor binds a new instance to the burner table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcBurner
        Inherits IfcEnergyConversionDevice

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(LANG.ID_TABLE_IFCBURNER)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Stored under ATTR.D12_BurnerType, not the PredefinedType-suffixed key that IfcBurnerType
        ''' uses.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue(ATTR.D12_BurnerType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(ATTR.D12_BurnerType, value)
            End Set
        End Property

    End Class
End Namespace
