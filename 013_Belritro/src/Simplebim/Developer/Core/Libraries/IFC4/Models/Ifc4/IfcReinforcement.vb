' Typed wrappers over rows of model tables for IFC reinforcing bars and meshes, both as
' occurrences and as types. Each concrete class is either built around an existing Row, or created
' from a Model: in that case the base is built without a row and then bound to the table found
' under the class's own IfcTables key. Every property reads and writes one named column through
' base helpers, with measures as Double? and other values as String. The abstract
' IfcReinforcingElement contributes SteelGrade to both bar and mesh, while
' IfcReinforcingElementType only forwards constructors to its parent.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Occurrence of a reinforcing bar; SteelGrade comes from IfcReinforcingElement, and the remaining
''' columns reappear on IfcReinforcingBarType, which is bound to a different table.
''' </summary>
Public Class IfcReinforcingBar
    Inherits IfcReinforcingElement

    ''' <summary>
    ''' Wraps a row that already exists, so no table lookup happens; the Row is handed unchanged up
    ''' the base chain.
    ''' </summary>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As Model)
        ' Goes through the Boolean overload that the abstract parents forward unchanged, so the
        ' object starts with no row and is tied to a table only by the SetTable call two lines
        ' down.
        MyBase.New(True)
        ' Indexing model.Tables with this class's own key is what makes the new object belong to
        ' the bar table; a constructor copied into another class must change the key.
        Dim modelTable As Table = model.Tables(IfcTables.ifcreinforcingbar)
        SetTable(modelTable, False)
    End Sub
    ''' <summary>
    ''' The string literal is the only link between this property and its stored column, so renaming
    ''' the property leaves the column name untouched; Double? lets Nothing reach the setter, and
    ''' what that stores is left to SetMeasureValueIfChanged.
    ''' </summary>
    Public Property NominalDiameter As Double?
        Get
            Return GetMeasureValue("NominalDiameter")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("NominalDiameter", value)
        End Set
    End Property

    ''' <summary>
    ''' Held independently of NominalDiameter: nothing here derives one from the other, so changing
    ''' the diameter leaves the area as it was.
    ''' </summary>
    Public Property CrossSectionArea As Double?
        Get
            Return GetMeasureValue("CrossSectionArea")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("CrossSectionArea", value)
        End Set
    End Property

    Public Property BarLength As Double?
        Get
            Return GetMeasureValue("BarLength")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("BarLength", value)
        End Set
    End Property

    ''' <summary>
    ''' The text is not checked in this class; whatever string is given goes straight to
    ''' SetStringValueIfChanged.
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property

    Public Property BarSurface As String
        Get
            Return GetStringValue("BarSurface")
        End Get
        Set(value As String)
            SetStringValueIfChanged("BarSurface", value)
        End Set
    End Property

End Class


''' <summary>
''' Type counterpart of IfcReinforcingBar, repeating the bar's columns in its own table and adding
''' BendingShapeCode.
''' </summary>
Public Class IfcReinforcingBarType
    Inherits IfcReinforcingElementType

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        ' Binding to the bar-type table instead of the bar table is the only difference from
        ' IfcReinforcingBar's model constructor.
        Dim modelTable As Table = model.Tables(IfcTables.ifcreinforcingbartype)
        SetTable(modelTable, False)
    End Sub
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property

    Public Property NominalDiameter As Double?
        Get
            Return GetMeasureValue("NominalDiameter")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("NominalDiameter", value)
        End Set
    End Property

    Public Property CrossSectionArea As Double?
        Get
            Return GetMeasureValue("CrossSectionArea")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("CrossSectionArea", value)
        End Set
    End Property

    Public Property BarLength As Double?
        Get
            Return GetMeasureValue("BarLength")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("BarLength", value)
        End Set
    End Property

    Public Property BarSurface As String
        Get
            Return GetStringValue("BarSurface")
        End Get
        Set(value As String)
            SetStringValueIfChanged("BarSurface", value)
        End Set
    End Property

    ''' <summary>
    ''' Present only on the type classes, not on the occurrence classes in this file.
    ''' </summary>
    Public Property BendingShapeCode As String
        Get
            Return GetStringValue("BendingShapeCode")
        End Get
        Set(value As String)
            SetStringValueIfChanged("BendingShapeCode", value)
        End Set
    End Property

End Class

''' <summary>
''' Protected constructors mean only subclasses create it; SteelGrade is declared here once, so
''' IfcReinforcingBar and IfcReinforcingMesh use the same column name for it.
''' </summary>
Public MustInherit Class IfcReinforcingElement
    Inherits IfcElementComponent

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' The flag is not read here, only passed on; it selects this overload over the Row one for
    ''' subclasses that bind a table afterwards.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    Public Property SteelGrade As String
        Get
            Return GetStringValue("SteelGrade")
        End Get
        Set(value As String)
            SetStringValueIfChanged("SteelGrade", value)
        End Set
    End Property

End Class

''' <summary>
''' Declares no columns of its own; it only carries both constructor overloads from the two type
''' classes up to IfcElementComponentType.
''' </summary>
Public MustInherit Class IfcReinforcingElementType
    Inherits IfcElementComponentType

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
End Class


''' <summary>
''' Mesh occurrence; its bar properties come in longitudinal and transverse pairs, each kept in its
''' own column with no link between the two directions.
''' </summary>
Public Class IfcReinforcingMesh
    Inherits IfcReinforcingElement

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        ' Mesh table key; the row-less object from the line above is attached to it next.
        Dim modelTable As Table = model.Tables(IfcTables.ifcreinforcingmesh)
        SetTable(modelTable, False)
    End Sub
    Public Property MeshLength As Double?
        Get
            Return GetMeasureValue("MeshLength")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("MeshLength", value)
        End Set
    End Property

    Public Property MeshWidth As Double?
        Get
            Return GetMeasureValue("MeshWidth")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("MeshWidth", value)
        End Set
    End Property

    ''' <summary>
    ''' Every Longitudinal and Transverse property is a distinct column, so setting one direction
    ''' leaves the other unchanged.
    ''' </summary>
    Public Property LongitudinalBarNominalDiameter As Double?
        Get
            Return GetMeasureValue("LongitudinalBarNominalDiameter")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("LongitudinalBarNominalDiameter", value)
        End Set
    End Property

    Public Property TransverseBarNominalDiameter As Double?
        Get
            Return GetMeasureValue("TransverseBarNominalDiameter")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("TransverseBarNominalDiameter", value)
        End Set
    End Property

    Public Property LongitudinalBarCrossSectionArea As Double?
        Get
            Return GetMeasureValue("LongitudinalBarCrossSectionArea")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("LongitudinalBarCrossSectionArea", value)
        End Set
    End Property

    Public Property TransverseBarCrossSectionArea As Double?
        Get
            Return GetMeasureValue("TransverseBarCrossSectionArea")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("TransverseBarCrossSectionArea", value)
        End Set
    End Property

    Public Property LongitudinalBarSpacing As Double?
        Get
            Return GetMeasureValue("LongitudinalBarSpacing")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("LongitudinalBarSpacing", value)
        End Set
    End Property

    Public Property TransverseBarSpacing As Double?
        Get
            Return GetMeasureValue("TransverseBarSpacing")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("TransverseBarSpacing", value)
        End Set
    End Property

    ''' <summary>
    ''' Like the other string columns in this file, it accepts any text without a check here.
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property

End Class

''' <summary>
''' Type counterpart of IfcReinforcingMesh, with the same mesh columns plus BendingShapeCode, bound
''' to its own table.
''' </summary>
Public Class IfcReinforcingMeshType
    Inherits IfcReinforcingElementType

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim modelTable As Table = model.Tables(IfcTables.ifcreinforcingmeshtype)
        SetTable(modelTable, False)
    End Sub
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property

    Public Property MeshLength As Double?
        Get
            Return GetMeasureValue("MeshLength")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("MeshLength", value)
        End Set
    End Property

    Public Property MeshWidth As Double?
        Get
            Return GetMeasureValue("MeshWidth")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("MeshWidth", value)
        End Set
    End Property

    Public Property LongitudinalBarNominalDiameter As Double?
        Get
            Return GetMeasureValue("LongitudinalBarNominalDiameter")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("LongitudinalBarNominalDiameter", value)
        End Set
    End Property

    Public Property TransverseBarNominalDiameter As Double?
        Get
            Return GetMeasureValue("TransverseBarNominalDiameter")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("TransverseBarNominalDiameter", value)
        End Set
    End Property

    Public Property LongitudinalBarCrossSectionArea As Double?
        Get
            Return GetMeasureValue("LongitudinalBarCrossSectionArea")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("LongitudinalBarCrossSectionArea", value)
        End Set
    End Property

    Public Property TransverseBarCrossSectionArea As Double?
        Get
            Return GetMeasureValue("TransverseBarCrossSectionArea")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("TransverseBarCrossSectionArea", value)
        End Set
    End Property

    Public Property LongitudinalBarSpacing As Double?
        Get
            Return GetMeasureValue("LongitudinalBarSpacing")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("LongitudinalBarSpacing", value)
        End Set
    End Property

    Public Property TransverseBarSpacing As Double?
        Get
            Return GetMeasureValue("TransverseBarSpacing")
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged("TransverseBarSpacing", value)
        End Set
    End Property

    ''' <summary>
    ''' As on IfcReinforcingBarType; the occurrence class IfcReinforcingMesh has no such column.
    ''' </summary>
    Public Property BendingShapeCode As String
        Get
            Return GetStringValue("BendingShapeCode")
        End Get
        Set(value As String)
            SetStringValueIfChanged("BendingShapeCode", value)
        End Set
    End Property

End Class
End Namespace
