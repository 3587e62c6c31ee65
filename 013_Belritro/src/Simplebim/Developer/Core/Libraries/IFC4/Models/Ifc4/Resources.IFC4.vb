' Defines typed wrappers over DataCube rows for a run of IFC4 entity kinds, each exposing entity
' attributes as properties that read and write the underlying row through attribute ids from
' IFC4LibraryTemplate. Concrete classes can be built in two ways: by wrapping an existing Row, or
' from a Model, where the wrapper is then bound to the table picked by its own TableTypeId. Scalar
' attributes go through typed Get/Set helpers for strings, integers and measures. Reference
' attributes store Row objects and are turned back into wrappers through Factory.GetWrapper.
' List-valued references are rebuilt into a new list on every read. Abstract classes only forward
' their constructors, so each concrete subclass binds its own table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Sensor wrapper whose single added attribute, PredefinedType, is held as a String rather than
    ''' an enumeration type, so callers read and write the raw text value.
    ''' </summary>
    Public Class IfcSensor : Inherits IfcDistributionControlElement
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The base is built through its Boolean constructor, which takes no row, and only
        ''' afterwards is the wrapper attached to the IfcSensor table; the table lookup has to
        ''' follow MyBase.New because Visual Basic requires the base call to be the first statement.
        ''' </summary>
        Public Sub New(model As Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcSensor)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"
        Public Property PredefinedType As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.PredefinedType)
            End Get
            Set(value As String)
                ' The column is chosen only by the AttributeTypeId, so the same PredefinedType id
                ' is shared by the sensor, sensor type, shading device and shading device type
                ' wrappers in this file.
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.PredefinedType, value)
            End Set
        End Property
#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' Same pattern as IfcSensor, but derived from the element-type base and bound to the
    ''' IfcSensorType table.
    ''' </summary>
    Public Class IfcSensorType : Inherits IfcDistributionControlElementType
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcSensorType)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"
        Public Property PredefinedType As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.PredefinedType)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.PredefinedType, value)
            End Set
        End Property
#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' Shading device wrapper under IfcBuildingElement; apart from the table id it is built and
    ''' read exactly like IfcSensor.
    ''' </summary>
    Public Class IfcShadingDevice : Inherits IfcBuildingElement
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcShadingDevice)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"
        Public Property PredefinedType As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.PredefinedType)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.PredefinedType, value)
            End Set
        End Property
#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' Type-level counterpart of IfcShadingDevice, bound to the IfcShadingDeviceType table.
    ''' </summary>
    Public Class IfcShadingDeviceType : Inherits IfcBuildingElementType
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcShadingDeviceType)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"
        Public Property PredefinedType As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.PredefinedType)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.PredefinedType, value)
            End Set
        End Property
#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' Groups a set of shape models under a name and description and links back to a product
    ''' definition shape; it derives directly from Ifc4Base.
    ''' </summary>
    Public Class IfcShapeAspect : Inherits Ifc4Base
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' There is no explicit MyBase call here, so the parameterless constructor of Ifc4Base
        ''' runs. The sibling classes pass True to a Boolean base constructor instead, so this path
        ''' may set up the base differently.
        ''' </summary>
        Public Sub New(model As Core.DataCube.DataModel.Model)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcShapeAspect)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"
        Public Property ShapeRepresentations As List(Of IfcShapeModel)
            Get
                ' A new list is built on every read, so adding to or removing from the returned
                ' list does not change the model; assign a list back through the setter to persist
                ' changes.
                Dim ret As New List(Of IfcShapeModel)
                Dim nodes = Me.GetReferencedRowList(IFC4LibraryTemplate.AttributeTypeId.ShapeRepresentations)
                ' A missing or empty reference list yields an empty list, never Nothing, so
                ' callers can iterate the result without a null check.
                If (nodes IsNot Nothing AndAlso nodes.Count > 0) Then
                    Dim wrapper As Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Ifc4Base
                    For Each node In nodes
                        wrapper = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Factory.GetWrapper(node)
                        ' Rows whose wrapper is Nothing or is not an IfcShapeModel are dropped
                        ' silently. A stored list of three rows where one wraps to another type
                        ' therefore reads back with two items.
                        If (wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcShapeModel) Then
                            ' The add relies on an implicit narrowing conversion from Ifc4Base to
                            ' IfcShapeModel, which cannot fail here because of the TypeOf test
                            ' just before it.
                            ret.Add(wrapper)
                        End If
                    Next
                End If
                Return ret
            End Get
            Set(value As List(Of IfcShapeModel))
                ' The whole reference list is replaced with the rows of the given wrappers, in
                ' order. Passing Nothing, or a list that contains Nothing, raises a
                ' NullReferenceException because each element's Row is read.
                Dim rows = New List(Of Core.DataCube.DataModel.Row)
                For Each v In value
                    rows.Add(v.Row)
                Next
                Me.SetReferencedRowList(IFC4LibraryTemplate.AttributeTypeId.ShapeRepresentations, rows)
            End Set
        End Property
        Public Property Name As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.Name)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.Name, value)
            End Set
        End Property
        Public Property Description As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.Description)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.Description, value)
            End Set
        End Property
        Public Property PartOfProductDefinitionShape As Ifc4Base
            Get
                ' Unlike the list getter, this getter does no type filtering: whatever wrapper the
                ' factory produces for the referenced row is returned as Ifc4Base.
                Return Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Factory.GetWrapper(Me.GetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.PartOfProductDefinitionShape))
            End Get
            Set(value As Ifc4Base)
                ' The setter reads value.Row, so assigning Nothing throws instead of clearing the
                ' reference.
                Me.SetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.PartOfProductDefinitionShape, value.Row)
            End Set
        End Property
#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' Abstract base that lets ShapeRepresentations be typed; it adds no attributes and binds no
    ''' table.
    ''' </summary>
    Public MustInherit Class IfcShapeModel : Inherits IfcRepresentation
#Region "Constructors"
        Protected Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Only forwards the flag to IfcRepresentation; the concrete subclass must call SetTable
        ''' itself, as IfcShapeRepresentation does.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region
#Region "Properties"

#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' Concrete shape model with no attributes of its own beyond those it inherits; this is the
    ''' class that picks the IfcShapeRepresentation table.
    ''' </summary>
    Public Class IfcShapeRepresentation : Inherits IfcShapeModel
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcShapeRepresentation)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"

#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    Public Class IfcShellBasedSurfaceModel : Inherits IfcGeometricRepresentationItem
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcShellBasedSurfaceModel)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"
        ''' <summary>
        ''' SbsmBoundary is typed as a list of Ifc4Base, so any wrapper kind is accepted on write
        ''' and returned on read.
        ''' </summary>
        Public Property SbsmBoundary As List(Of Ifc4Base)
            Get
                Dim ret As New List(Of Ifc4Base)
                Dim nodes = Me.GetReferencedRowList(IFC4LibraryTemplate.AttributeTypeId.SbsmBoundary)
                If (nodes IsNot Nothing AndAlso nodes.Count > 0) Then
                    Dim wrapper As Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Ifc4Base
                    For Each node In nodes
                        wrapper = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Factory.GetWrapper(node)
                        ' Because wrapper is declared as Ifc4Base, the TypeOf test holds for every
                        ' non-Nothing result; in practice only rows the factory cannot wrap are
                        ' skipped.
                        If (wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is Ifc4Base) Then
                            ret.Add(wrapper)
                        End If
                    Next
                End If
                Return ret
            End Get
            Set(value As List(Of Ifc4Base))
                ' As with ShapeRepresentations, this replaces the whole boundary list, and a
                ' Nothing list or element throws while the rows are collected.
                Dim rows = New List(Of Core.DataCube.DataModel.Row)
                For Each v In value
                    rows.Add(v.Row)
                Next
                Me.SetReferencedRowList(IFC4LibraryTemplate.AttributeTypeId.SbsmBoundary, rows)
            End Set
        End Property
#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' Abstract base for simple properties, forwarding both constructors to IfcProperty without
    ''' binding a table.
    ''' </summary>
    Public MustInherit Class IfcSimpleProperty : Inherits IfcProperty
#Region "Constructors"
        Protected Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region
#Region "Properties"

#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' Template describing a simple property: its template and measure types as text, optional
    ''' enumerators and units as references, plus an expression and an access state.
    ''' </summary>
    Public Class IfcSimplePropertyTemplate : Inherits IfcPropertyTemplate
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcSimplePropertyTemplate)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"
        Public Property TemplateType As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.TemplateType)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.TemplateType, value)
            End Set
        End Property
        Public Property PrimaryMeasureType As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.PrimaryMeasureType)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.PrimaryMeasureType, value)
            End Set
        End Property
        Public Property SecondaryMeasureType As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.SecondaryMeasureType)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.SecondaryMeasureType, value)
            End Set
        End Property
        Public Property Enumerators As IfcPropertyEnumeration
            Get
                ' The factory result is returned only if it is an IfcPropertyEnumeration. Nothing
                ' is returned both when there is no reference and when the referenced row wraps to
                ' another type, so callers cannot tell these two cases apart.
                Dim wrapper = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Factory.GetWrapper(Me.GetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.Enumerators))
                If (wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcPropertyEnumeration) Then
                    ' The return narrows the Ifc4Base result implicitly, which is covered by the
                    ' preceding type check.
                    Return wrapper
                End If
                Return Nothing
            End Get
            Set(value As IfcPropertyEnumeration)
                Me.SetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.Enumerators, value.Row)
            End Set
        End Property
        ''' <summary>
        ''' Units are exposed as plain Ifc4Base, so no type check is applied; the getter returns
        ''' whatever the factory produces for the referenced row.
        ''' </summary>
        Public Property PrimaryUnit As Ifc4Base
            Get
                Return Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Factory.GetWrapper(Me.GetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.PrimaryUnit))
            End Get
            Set(value As Ifc4Base)
                ' As with the other reference setters, value.Row is dereferenced, so Nothing
                ' cannot be used to clear the unit.
                Me.SetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.PrimaryUnit, value.Row)
            End Set
        End Property
        Public Property SecondaryUnit As Ifc4Base
            Get
                Return Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Factory.GetWrapper(Me.GetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.SecondaryUnit))
            End Get
            Set(value As Ifc4Base)
                Me.SetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.SecondaryUnit, value.Row)
            End Set
        End Property
        Public Property Expression As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.Expression)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.Expression, value)
            End Set
        End Property
        Public Property AccessState As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.AccessState)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.AccessState, value)
            End Set
        End Property
#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' Site wrapper combining geographic reference values, a land title and a postal address
    ''' reference on top of the spatial structure element base.
    ''' </summary>
    Public Class IfcSite : Inherits IfcSpatialStructureElement
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcSite)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"
        ''' <summary>
        ''' Latitude and longitude are stored as a single nullable Integer through the integer
        ''' helpers; Nothing stands for an absent value.
        ''' </summary>
        Public Property RefLatitude As Integer?
            Get
                Return Me.GetIntegerValue(IFC4LibraryTemplate.AttributeTypeId.RefLatitude)
            End Get
            Set(value As Integer?)
                Me.SetIntegerValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.RefLatitude, value)
            End Set
        End Property
        Public Property RefLongitude As Integer?
            Get
                Return Me.GetIntegerValue(IFC4LibraryTemplate.AttributeTypeId.RefLongitude)
            End Get
            Set(value As Integer?)
                Me.SetIntegerValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.RefLongitude, value)
            End Set
        End Property
        ''' <summary>
        ''' Elevation goes through the measure helpers as a nullable Double, unlike the integer
        ''' coordinates above it.
        ''' </summary>
        Public Property RefElevation As Double?
            Get
                Return Me.GetMeasureValue(IFC4LibraryTemplate.AttributeTypeId.RefElevation)
            End Get
            Set(value As Double?)
                Me.SetMeasureValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.RefElevation, value)
            End Set
        End Property
        Public Property LandTitleNumber As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.LandTitleNumber)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.LandTitleNumber, value)
            End Set
        End Property
        Public Property SiteAddress As IfcPostalAddress
            Get
                ' The address is returned only when the referenced row wraps to an
                ' IfcPostalAddress; any other wrapper type reads as Nothing.
                Dim wrapper = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Factory.GetWrapper(Me.GetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.SiteAddress))
                If (wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcPostalAddress) Then
                    Return wrapper
                End If
                Return Nothing
            End Get
            Set(value As IfcPostalAddress)
                ' Assigning Nothing throws, because Row is read from the value before anything is
                ' stored.
                Me.SetReferencedRow(IFC4LibraryTemplate.AttributeTypeId.SiteAddress, value.Row)
            End Set
        End Property
#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
    ''' <summary>
    ''' SI unit wrapper under IfcNamedUnit that adds Prefix and Name as raw strings.
    ''' </summary>
    Public Class IfcSIUnit : Inherits IfcNamedUnit
#Region "Constructors"
        Public Sub New(row As Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Core.DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables(IFC4LibraryTemplate.TableTypeId.IfcSIUnit)
            Me.SetTable(table, False)
        End Sub
#End Region
#Region "Properties"
        ''' <summary>
        ''' Prefix is kept as text, so any prefix is stored exactly as given and read back the same
        ''' way.
        ''' </summary>
        Public Property Prefix As String
            Get
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.Prefix)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.Prefix, value)
            End Set
        End Property
        Public Property Name As String
            Get
                ' Name uses the same Name attribute id as IfcShapeAspect.Name; the table the
                ' wrapper is bound to decides which row's value is read.
                Return Me.GetStringValue(IFC4LibraryTemplate.AttributeTypeId.Name)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(IFC4LibraryTemplate.AttributeTypeId.Name, value)
            End Set
        End Property
#End Region
#Region "Methods"

#End Region
#Region "Data members"

#End Region
    End Class
End Namespace
