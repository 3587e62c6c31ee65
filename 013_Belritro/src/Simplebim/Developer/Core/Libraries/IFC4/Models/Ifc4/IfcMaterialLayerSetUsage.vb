Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Exceptions
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Template generated class to wrap a DataModel.Row object with IFC4 concepts
''' </summary>
Public Class IfcMaterialLayerSetUsage
    Inherits IfcMaterialUsageDefinition

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Binds a fresh wrapper to the IfcMaterialLayerSetUsage table of the given model.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim tdef As Table = model.Tables!IfcMaterialLayerSetUsage
        SetTable(tdef, False)
    End Sub

    ''' <summary>
    ''' Map property to table IfcMaterialLayerSetUsage, ForLayerSet
    ''' </summary>
    Public Property ForLayerSet As IfcMaterialLayerSet
        Get
            ' Gives Nothing when no layer set is referenced or its wrapper is another type.
            Dim w1 = Factory.GetWrapper(GetReferencedRow("ForLayerSet"))
            If w1 IsNot Nothing AndAlso TypeOf (w1) Is IfcMaterialLayerSet Then Return CType(w1, IfcMaterialLayerSet)
            Return Nothing
        End Get
        Set(value As IfcMaterialLayerSet)
            ' Reading value.Row means assigning Nothing raises a NullReferenceException.
            SetReferencedRow("ForLayerSet", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialLayerSetUsage, LayerSetDirection
    ''' </summary>
    Public Property LayerSetDirection As String
        Get
            ' Kept as plain text; this wrapper does not check it against any set of allowed
            ' values, and the same holds for DirectionSense.
            Return GetStringValue("LayerSetDirection")
        End Get
        Set(value As String)
            SetStringValueIfChanged("LayerSetDirection", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialLayerSetUsage, DirectionSense
    ''' </summary>
    Public Property DirectionSense As String
        Get
            Return GetStringValue("DirectionSense")
        End Get
        Set(value As String)
            SetStringValueIfChanged("DirectionSense", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialLayerSetUsage, OffsetFromReferenceLine
    ''' </summary>
    Public Property OffsetFromReferenceLine As Double?
        Get
            ' Nullable, so callers must handle Nothing; the same holds for ReferenceExtent.
            Return GetMeasureValue("OffsetFromReferenceLine")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("OffsetFromReferenceLine", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialLayerSetUsage, ReferenceExtent
    ''' </summary>
    Public Property ReferenceExtent As Double?
        Get
            Return GetMeasureValue("ReferenceExtent")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("ReferenceExtent", value)
        End Set
    End Property

End Class
End Namespace
