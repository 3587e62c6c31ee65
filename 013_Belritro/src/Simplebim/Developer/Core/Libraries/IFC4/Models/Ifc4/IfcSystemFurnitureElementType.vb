' Type counterpart of IfcSystemFurnitureElement, built the same way with its own table key and a
' string PredefinedType column.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcSystemFurnitureElementType
        Inherits IfcFurnishingElementType

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            ' The base call must come first in Visual Basic, so the table is chosen only after the
            ' instance exists without a row.
            MyBase.New(True)

            Dim TheTable = model.Tables("_491552")
            SetTable(TheTable, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue("_87210")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("_87210", value)
            End Set
        End Property


    End Class

End Namespace
