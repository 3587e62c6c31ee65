' Wraps a row as a plate type and adds a PredefinedType string to its building element type base.
' It is built either from an existing row or empty in this class's table in the model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public Class IfcPlateType
        Inherits IfcBuildingElementType

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        '''  <summary> Create a new empty instance of a IfcPlateType </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcPlateType.DefaultTableName)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' The predefined type is kept as a plain string, so no check against a set of allowed
        ''' values happens in this class.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue(IfcPlateType.PropDefPredefinedType)
            End Get
            Set(value As String)
                SetStringValueIfChanged(IfcPlateType.PropDefPredefinedType, value)
            End Set
        End Property

    End Class
End Namespace
