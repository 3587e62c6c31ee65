Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Exceptions
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Template generated class to wrap a DataModel.Row object with IFC4 concepts
''' </summary>
Public Class IfcMaterialProfile
    Inherits IfcMaterialDefinition

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Protected pass-through so a derived wrapper can skip this class's model constructor and bind
    ''' its own table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' Uses the same base path as the protected constructor, then binds the IfcMaterialProfile
    ''' table.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim tdef As Table = model.Tables!IfcMaterialProfile
        SetTable(tdef, False)
    End Sub

    ''' <summary>
    ''' Map property to table IfcMaterialProfile, Name
    ''' </summary>
    Public Property Name As String
        Get
            Return GetStringValue("Name")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Name", value)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialProfile, Description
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
    ''' Map property to table IfcMaterialProfile, Material
    ''' </summary>
    Public Property Material As IfcMaterial
        Get
            ' Nothing when the reference is empty or its wrapper is not an IfcMaterial.
            Dim w1 = Factory.GetWrapper(GetReferencedRow("Material"))
            If w1 IsNot Nothing AndAlso TypeOf (w1) Is IfcMaterial Then Return CType(w1, IfcMaterial)
            Return Nothing
        End Get
        Set(value As IfcMaterial)
            ' value.Row is read first, so assigning Nothing raises a NullReferenceException;
            ' Profile behaves the same.
            SetReferencedRow("Material", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialProfile, Profile
    ''' </summary>
    Public Property Profile As IfcProfileDef
        Get
            Dim w1 = Factory.GetWrapper(GetReferencedRow("Profile"))
            ' TypeOf ... Is also accepts wrappers of classes derived from IfcProfileDef; any other
            ' wrapper gives Nothing.
            If w1 IsNot Nothing AndAlso TypeOf (w1) Is IfcProfileDef Then Return CType(w1, IfcProfileDef)
            Return Nothing
        End Get
        Set(value As IfcProfileDef)
            SetReferencedRow("Profile", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Map property to table IfcMaterialProfile, Priority
    ''' </summary>
    Public Property Priority As Integer?
        Get
            ' Nullable: callers must handle Nothing as well as 0.
            Return GetIntegerValue("Priority")
        End Get
        Set(value As Integer?)
            SetIntegerValueIfChanged("Priority", value)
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

End Class
End Namespace
