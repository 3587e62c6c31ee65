Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Exceptions
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Template generated class to wrap a DataModel.Row object with IFC4 concepts
''' </summary>
Public Class IfcMaterialLayerWithOffsets
    Inherits IfcMaterialLayer

    ''' <summary>
    ''' Also exposes every property of IfcMaterialLayer on the same row.
    ''' </summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        ' Goes through IfcMaterialLayer's protected constructor rather than its model constructor,
        ' so only this wrapper's table is bound.
        MyBase.New(True)
        Dim tdef As Table = model.Tables!IfcMaterialLayerWithOffsets
        SetTable(tdef, False)
    End Sub

    ''' <summary>
    ''' Map property to table IfcMaterialLayerWithOffsets, OffsetDirection
    ''' </summary>
    Public Property OffsetDirection As String
        Get
            Return GetStringValue("OffsetDirection")
        End Get
        Set(value As String)
            SetStringValueIfChanged("OffsetDirection", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialLayerWithOffsets, OffsetValues
    ''' </summary>
    Public Property OffsetValues As List(Of Double)
        Get
            Return GetMeasureValueList("OffsetValues")
        End Get
        Set(value As List(Of Double))
            SetMeasureValueList("OffsetValues", value)
        End Set
    End Property

End Class
End Namespace
