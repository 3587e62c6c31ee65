' Wraps furnishing elements, furniture and their type objects as rows of a data model, in two
' parallel hierarchies: occurrences under IfcElement and types under IfcElementType. Each class
' can wrap an existing row, or be created from a model by binding to its own table after base
' construction. Furniture exposes its predefined type as a string. The furniture type also exposes
' its assembly place as a string. Both read and write straight through the row helpers.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcFurnishingElement
    Inherits IfcElement

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' This is protected so subclasses can reach it. IfcFurniture's model constructor calls
    ''' MyBase.New(True), which lands here and passes the flag up without binding a table, so the
    ''' subclass binds its own table instead.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_FURNISHINGELEMENT_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

End Class

Public Class IfcFurnishingElementType
    Inherits IfcElementType

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' This serves IfcFurnitureType the same way the protected flag constructor of
    ''' IfcFurnishingElement serves IfcFurniture.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_FURNISHINGELEMENTTYPE_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

End Class

Public Class IfcFurniture
    Inherits IfcFurnishingElement

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        ' The table bound is the furniture table, not the furnishing element table, because the
        ' base was reached through the flag constructor and not its model constructor.
        Dim tb = model.Tables(IFC_FURNITURE_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

#Region "Properties"
Public Property PredefinedType As String
    Get
        Return GetStringValue(IFC_FURNITURE_PREDEFINEDTYPE)
    End Get
    Set(value As String)
        SetStringValueIfChanged(IFC_FURNITURE_PREDEFINEDTYPE, value)
    End Set
End Property
#End Region

End Class

Public Class IfcFurnitureType
    Inherits IfcFurnishingElementType

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_FURNITURETYPE_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

#Region "Properties"
        ''' <summary>
''' An identifier, in the form of an enumerated data type, that distinguishes the variable assembly constraints. 
''' </summary>
Public Property AssemblyPlace As String
    Get
        Return GetStringValue(IFC_FURNITURETYPE_ASSEMBLYPLACE)
    End Get
    Set(value As String)
        ' The setter goes through the change-checking helper under the same column constant the
        ' getter reads.
        SetStringValueIfChanged(IFC_FURNITURETYPE_ASSEMBLYPLACE, value)
    End Set
End Property

Public Property PredefinedType As String
    Get
        Return GetStringValue(IFC_FURNITURETYPE_PREDEFINEDTYPE)
    End Get
    Set(value As String)
        SetStringValueIfChanged(IFC_FURNITURETYPE_PREDEFINEDTYPE, value)
    End Set
End Property
#End Region

End Class
End Namespace
