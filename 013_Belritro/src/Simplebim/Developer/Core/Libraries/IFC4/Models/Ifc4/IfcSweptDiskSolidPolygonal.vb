' Wrapper for the polygonal variant of the swept disk solid; it keeps all inherited members and
' adds one nullable Double stored through the measure accessors.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcSweptDiskSolidPolygonal
        Inherits IfcSweptDiskSolid

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            ' Calls the parent's protected rowless constructor, not its Model constructor, so only
            ' this class's table gets bound.
            MyBase.New(True)

            Dim TheTable = model.Tables("_471638")
            SetTable(TheTable, False)
        End Sub

        Public Property FilletRadius As Double?
            Get
                Return GetMeasureValue("_30954")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("_30954", value)
            End Set
        End Property


    End Class

End Namespace
