' Wraps a row of the tendon type table, with constructors that either take the row or bind to the
' table found in a Model. Its string PredefinedType and three nullable measure properties hold no
' fields, and every access goes through the base accessors to the row column named by an IfcTableD
' constant.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTendonType
        Inherits IfcReinforcingElementType

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            ' The table key and column constants differ from those IfcTendon uses, so the two
            ' classes share property names like NominalDiameter but address different columns.
            Dim table = model.Tables(IfcTableD.TENDONTYPE)
            SetTable(table, False)
        End Sub

        Public Property [PredefinedType] As String
        Get
            Return GetStringValue(IfcTableD.TENDONTYPE_PREDEFINED_TYPE)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TENDONTYPE_PREDEFINED_TYPE, value)
        End Set
        End Property
        Public Property [NominalDiameter] As Double?
        Get
            Return GetMeasureValue(IfcTableD.TENDONTYPE_NOMINAL_DIAMETER)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IfcTableD.TENDONTYPE_NOMINAL_DIAMETER, value)
        End Set
        End Property
        Public Property [CrossSectionArea] As Double?
        Get
            Return GetMeasureValue(IfcTableD.TENDONTYPE_CROSS_SECTION_AREA)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IfcTableD.TENDONTYPE_CROSS_SECTION_AREA, value)
        End Set
        End Property
        Public Property [SheethDiameter] As Double?
        Get
            Return GetMeasureValue(IfcTableD.TENDONTYPE_SHEETH_DIAMETER)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IfcTableD.TENDONTYPE_SHEETH_DIAMETER, value)
        End Set
        End Property
    End Class
End Namespace
