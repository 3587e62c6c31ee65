' Typed wrapper classes expose rows of a Model's tables as IFC4 entities for electric generators,
' motors, time controls, elements, ellipses and energy conversion devices. A concrete class can
' either wrap an existing Row or be created from a Model. In the Model case, the Boolean base
' constructor runs first and SetTable then binds the object to the table named after the class.
' Abstract classes only pass their constructor forms up the inheritance chain. Properties keep no
' state of their own: each getter and setter works on a named column of the underlying row through
' base-class helpers. References to other entities are stored as rows and turned back into
' wrappers by Factory.GetWrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Generator entity: the energy conversion device base plus one string column, PredefinedType.
    ''' </summary>
    Public Class IfcElectricGenerator
        Inherits IfcEnergyConversionDevice
        ''' <summary>
        ''' Wraps a row that already exists. Nothing is added to any table here.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            ' The Boolean constructor chain builds the object without a row. SetTable then
            ' attaches it to the "IfcElectricGenerator" table, so that string must be a key in
            ' model.Tables.
            MyBase.New(True)
            SetTable(model.Tables("IfcElectricGenerator"), False)
        End Sub
        ''' <summary>
        ''' Stored as a plain string in the "PredefinedType" column. This class performs no
        ''' validation of the text.
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Type-level counterpart of IfcElectricGenerator. It is built the same way but bound to the
    ''' "IfcElectricGeneratorType" table.
    ''' </summary>
    Public Class IfcElectricGeneratorType
        Inherits IfcEnergyConversionDeviceType
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcElectricGeneratorType"), False)
        End Sub
        Public Property PredefinedType() As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Motor entity with the same shape as IfcElectricGenerator, differing only in the table it
    ''' binds to.
    ''' </summary>
    Public Class IfcElectricMotor
        Inherits IfcEnergyConversionDevice
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcElectricMotor"), False)
        End Sub
        Public Property PredefinedType() As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Type-level motor entity. It sits under the abstract IfcEnergyConversionDeviceType, whose
    ''' Protected Boolean constructor this class reaches through MyBase.New(True).
    ''' </summary>
    Public Class IfcElectricMotorType
        Inherits IfcEnergyConversionDeviceType
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcElectricMotorType"), False)
        End Sub
        Public Property PredefinedType() As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Time control entity. Unlike the generator and motor, it derives from IfcFlowController
    ''' rather than IfcEnergyConversionDevice.
    ''' </summary>
    Public Class IfcElectricTimeControl
        Inherits IfcFlowController
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcElectricTimeControl"), False)
        End Sub
        Public Property PredefinedType() As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Type-level time control entity, bound to the "IfcElectricTimeControlType" table through the
    ''' same two-step construction.
    ''' </summary>
    Public Class IfcElectricTimeControlType
        Inherits IfcFlowControllerType
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcElectricTimeControlType"), False)
        End Sub
        Public Property PredefinedType() As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Abstract base that adds the "Tag" string column. Its constructors are Protected, so it is
    ''' only instantiated through subclasses such as IfcElementAssembly.
    ''' </summary>
    Public MustInherit Class IfcElement
        Inherits IfcProduct
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' The Boolean is only forwarded to IfcProduct. Nothing in this class reads its value.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
        Public Property Tag() As String
            Get
                Return GetStringValue("Tag")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("Tag", value)
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Abstract surface base whose only column is a reference to a placement row.
    ''' </summary>
    Public MustInherit Class IfcElementarySurface
        Inherits IfcSurface
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
        Public Property Position() As IfcAxis2Placement3D
            Get
                ' Factory.GetWrapper turns the referenced row into a wrapper. TryCast yields
                ' Nothing when that wrapper is not an IfcAxis2Placement3D, instead of throwing.
                Return TryCast(Factory.GetWrapper(GetReferencedRow("Position")), IfcAxis2Placement3D)
            End Get
            Set(ByVal value As IfcAxis2Placement3D)
                ' Only the wrapper's Row is stored, so the setter needs a non-Nothing value to
                ' read .Row from.
                SetReferencedRow("Position", value.Row)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Assembly entity. It adds AssemblyPlace and PredefinedType string columns on top of the Tag
    ''' inherited from IfcElement.
    ''' </summary>
    Public Class IfcElementAssembly
        Inherits IfcElement
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcElementAssembly"), False)
        End Sub
        Public Property AssemblyPlace() As String
            Get
                Return GetStringValue("AssemblyPlace")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("AssemblyPlace", value)
            End Set
        End Property
        Public Property PredefinedType() As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Type-level assembly entity, deriving directly from the abstract IfcElementType.
    ''' </summary>
    Public Class IfcElementAssemblyType
        Inherits IfcElementType
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcElementAssemblyType"), False)
        End Sub
        Public Property PredefinedType() As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds no columns. It only gives component subclasses a common IfcElement base.
    ''' </summary>
    Public MustInherit Class IfcElementComponent
        Inherits IfcElement
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    ''' <summary>
    ''' Type-side twin of IfcElementComponent, also adding no columns.
    ''' </summary>
    Public MustInherit Class IfcElementComponentType
        Inherits IfcElementType
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    ''' <summary>
    ''' Quantity set with a measurement-method string and a list of references to physical quantity
    ''' rows.
    ''' </summary>
    Public Class IfcElementQuantity
        Inherits IfcQuantitySet
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcElementQuantity"), False)
        End Sub
        Public Property MethodOfMeasurement() As String
            Get
                Return GetStringValue("MethodOfMeasurement")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("MethodOfMeasurement", value)
            End Set
        End Property
        Public Property Quantities() As List(Of IfcPhysicalQuantity)
            Get
                ' A fresh list is built on every read. Adding or removing items in the returned
                ' list does not change the row; assign the property to store changes.
                Dim result As New List(Of IfcPhysicalQuantity)()
                Dim referencedModels As List(Of Row) = GetReferencedRowList("Quantities")
                ' With no referenced rows, whether the list is Nothing or empty, the getter
                ' returns an empty list rather than Nothing.
                If referencedModels Is Nothing OrElse referencedModels.Count <= 0 Then
                    Return result
                End If
                For Each referencedModel As Row In referencedModels
                    Dim referencedWrapper As Ifc4Base = Factory.GetWrapper(referencedModel)
                    ' Rows whose wrapper is missing or not an IfcPhysicalQuantity are skipped. For
                    ' example, three referenced rows, one of which wraps another entity type,
                    ' yield a list of two.
                    If referencedWrapper IsNot Nothing AndAlso TypeOf referencedWrapper Is IfcPhysicalQuantity Then
                        result.Add(DirectCast(referencedWrapper, IfcPhysicalQuantity))
                    End If
                Next
                Return result
            End Get
            Set(ByVal value As List(Of IfcPhysicalQuantity))
                ' The setter rebuilds the whole reference list from the given items. value must
                ' not be Nothing, and each item's Row is read.
                Dim rows As New List(Of Row)()
                For Each item As IfcPhysicalQuantity In value
                    rows.Add(item.Row)
                Next
                ' Replaces the stored references as a whole rather than merging with the previous
                ' list.
                SetReferencedRowList("Quantities", rows)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Abstract base for element type entities. It adds the "ElementType" string column inherited
    ''' by classes such as IfcElementAssemblyType.
    ''' </summary>
    Public MustInherit Class IfcElementType
        Inherits IfcTypeProduct
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
        Public Property ElementType() As String
            Get
                Return GetStringValue("ElementType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("ElementType", value)
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Conic entity with two semi-axis lengths stored as measure columns.
    ''' </summary>
    Public Class IfcEllipse
        Inherits IfcConic
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcEllipse"), False)
        End Sub
        ''' <summary>
        ''' Nullable(Of Double) lets the property carry no value at all, distinct from a length of
        ''' zero.
        ''' </summary>
        Public Property SemiAxis1() As Nullable(Of Double)
            Get
                Return GetMeasureValue("SemiAxis1")
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetMeasureValueIfChanged("SemiAxis1", value)
            End Set
        End Property
        Public Property SemiAxis2() As Nullable(Of Double)
            Get
                Return GetMeasureValue("SemiAxis2")
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetMeasureValueIfChanged("SemiAxis2", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Profile definition with the same two column names as IfcEllipse but bound to its own
    ''' "IfcEllipseProfileDef" table.
    ''' </summary>
    Public Class IfcEllipseProfileDef
        Inherits IfcParameterizedProfileDef
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcEllipseProfileDef"), False)
        End Sub
        Public Property SemiAxis1() As Nullable(Of Double)
            Get
                Return GetMeasureValue("SemiAxis1")
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetMeasureValueIfChanged("SemiAxis1", value)
            End Set
        End Property
        Public Property SemiAxis2() As Nullable(Of Double)
            Get
                Return GetMeasureValue("SemiAxis2")
            End Get
            Set(ByVal value As Nullable(Of Double))
                SetMeasureValueIfChanged("SemiAxis2", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Unlike its type counterpart, this class is concrete. It has a public Row constructor, a
    ''' public Model constructor and a Protected Boolean one.
    ''' </summary>
    Public Class IfcEnergyConversionDevice
        Inherits IfcDistributionFlowElement
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Protected so that subclasses such as IfcElectricGenerator and IfcElectricMotor can chain
        ''' through here without binding to this class's table.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcEnergyConversionDevice"), False)
        End Sub
    End Class


    ''' <summary>
    ''' Abstract, with Protected constructors only. Its generator and motor subclasses supply the
    ''' table binding.
    ''' </summary>
    Public MustInherit Class IfcEnergyConversionDeviceType
        Inherits IfcDistributionFlowElementType
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class
End Namespace
