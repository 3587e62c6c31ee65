Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Exceptions
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Template generated class to wrap a DataModel.Row object with IFC4 concepts
''' </summary>
Public Class IfcMaterialLayer
    Inherits IfcMaterialDefinition

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Pass-through kept so derived wrappers such as IfcMaterialLayerWithOffsets can bypass the
    ''' model constructor below and bind their own table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Model)
        ' Takes the same base path as the protected constructor, then binds this wrapper to the
        ' IfcMaterialLayer table of the given model.
        MyBase.New(True)
        Dim tdef As Table = model.Tables!IfcMaterialLayer
        SetTable(tdef, False)
    End Sub

    ''' <summary>
    ''' Map property to table IfcMaterialLayer, Material
    ''' </summary>
    Public Property Material As IfcMaterial
        Get
            ' Returns Nothing both when no row is referenced and when the referenced row's wrapper
            ' is not an IfcMaterial.
            Dim w1 = Factory.GetWrapper(GetReferencedRow("Material"))
            If w1 IsNot Nothing AndAlso TypeOf (w1) Is IfcMaterial Then Return CType(w1, IfcMaterial)
            Return Nothing
        End Get
        Set(value As IfcMaterial)
            ' value.Row is read unconditionally, so assigning Nothing raises a
            ' NullReferenceException.
            SetReferencedRow("Material", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialLayer, LayerThickness
    ''' </summary>
    Public Property LayerThickness As Double?
        Get
            Return GetMeasureValue("LayerThickness")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("LayerThickness", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialDefinition, Name
    ''' </summary>
    Public Property Name As String
        Get
            ' Columns are found by name on this row, so each string must match a column of the
            ' bound table.
            Return GetStringValue("Name")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Name", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialDefinition, Description
    ''' </summary>
    Public Property Description As String
        Get
            Return GetStringValue("Description")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Description", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialDefinition, Category
    ''' </summary>
    Public Property Category As String
        Get
            Return GetStringValue("Category")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Category", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialDefinition, Priority
    ''' </summary>
    Public Property Priority As Integer?
        Get
            Return GetIntegerValue("Priority")
        End Get
        Set(value As Integer?)
            SetIntegerValueIfChanged("Priority", value)
        End Set
    End Property

End Class
End Namespace
