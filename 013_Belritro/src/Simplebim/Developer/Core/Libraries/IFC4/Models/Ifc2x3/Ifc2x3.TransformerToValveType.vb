' Wraps rows of a data-cube model as IFC2x3 entity classes, from IfcTransformerType to
' IfcValveType, and exposes each row's columns as typed properties. Every class has two
' constructors. One wraps an existing Row. The other takes a Model, passes True to its base (or no
' argument, in IfcUnitAssignment), then binds the object to the table named after the class.
' Scalar properties read and write a column by name through base helpers. Reference properties
' turn stored rows back into wrapper objects through Factory.GetWrapper, and their setters store
' each wrapper's Row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcTransformerType
        Inherits IfcEnergyConversionDeviceType


#Region "Constructors"
        ''' <summary>
        ''' Wraps a row that already exists, for example one the factory hands back when resolving a
        ''' reference.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates an object bound to the model's IfcTransformerType table; the other model
        ''' constructors in this file follow the same two steps.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' The table is looked up by the literal class name, so this string must match a key in
            ' model.Tables; every class here passes False as the second argument.
            SetTable(model.Tables("IfcTransformerType"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [PredefinedType] As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                ' The column name must match the getter's string exactly, or writes and reads
                ' would go to different columns.
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
#End Region
    End Class


    ''' <summary>
    ''' Unlike the type classes around it, this one derives from IfcElement and stores OperationType
    ''' where the others store PredefinedType.
    ''' </summary>
    Public Class IfcTransportElement
        Inherits IfcElement


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcTransportElement"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [OperationType] As String
            Get
                Return GetStringValue("OperationType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("OperationType", value)
            End Set
        End Property
#End Region
    End Class



    Public Class IfcTransportElementType
        Inherits IfcElementType


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcTransportElementType"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [PredefinedType] As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Declares no attributes of its own, so it offers only what IfcParameterizedProfileDef and its
    ''' bases expose.
    ''' </summary>
    Public Class IfcTrapeziumProfileDef
        Inherits IfcParameterizedProfileDef


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcTrapeziumProfileDef"), False)
        End Sub
#End Region

#Region "Attributes"
#End Region
    End Class



    Public Class IfcTrimmedCurve
        Inherits IfcBoundedCurve


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcTrimmedCurve"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [BasisCurve] As IfcCurve
            Get
                ' The referenced row is wrapped by the factory, and TryCast gives Nothing when
                ' there is no such wrapper or it is not an IfcCurve, so callers must allow for
                ' Nothing.
                Return TryCast(Factory.GetWrapper(GetReferencedRow("BasisCurve")), IfcCurve)
            End Get
            Set(value As IfcCurve)
                ' Only the wrapper's Row is stored, so value must not be Nothing; the getter
                ' rebuilds a wrapper from that row.
                SetReferencedRow("BasisCurve", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Nullable, so a column with no value reads and writes as Nothing instead of False.
        ''' </summary>
        Public Property [SenseAgreement] As Boolean?
            Get
                Return GetBooleanValue("SenseAgreement")
            End Get
            Set(value As Boolean?)
                SetBooleanValueIfChanged("SenseAgreement", value)
            End Set
        End Property


        Public Property [MasterRepresentation] As String
            Get
                Return GetStringValue("MasterRepresentation")
            End Get
            Set(value As String)
                SetStringValueIfChanged("MasterRepresentation", value)
            End Set
        End Property

#End Region
    End Class


    ''' <summary>
    ''' Like IfcTrapeziumProfileDef, adds no attributes beyond its base.
    ''' </summary>
    Public Class IfcTShapeProfileDef
        Inherits IfcParameterizedProfileDef


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcTShapeProfileDef"), False)
        End Sub
#End Region

#Region "Attributes"
#End Region
    End Class


    Public Class IfcTubeBundleType
        Inherits IfcEnergyConversionDeviceType


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcTubeBundleType"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [PredefinedType] As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Inherits the first repeat factor from IfcOneDirectionRepeatFactor and adds the second one as
    ''' a referenced vector row.
    ''' </summary>
    Public Class IfcTwoDirectionRepeatFactor
        Inherits IfcOneDirectionRepeatFactor


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcTwoDirectionRepeatFactor"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [SecondRepeatFactor] As IfcVector
            Get
                ' Gives Nothing when the referenced row does not wrap to an IfcVector.
                Return TryCast(Factory.GetWrapper(GetReferencedRow("SecondRepeatFactor")), IfcVector)
            End Get
            Set(value As IfcVector)
                ' value must not be Nothing, because its Row is read before anything is stored.
                SetReferencedRow("SecondRepeatFactor", value.Row)
            End Set
        End Property

#End Region
    End Class

    Public Class IfcTypeObject
        Inherits IfcObjectDefinition


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets derived model constructors such as IfcTypeProduct's chain up with True without this
        ''' class calling SetTable on its own table, so only the most-derived class binds a table.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)

        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcTypeObject"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [ApplicableOccurrence] As String
            Get
                Return GetStringValue("ApplicableOccurrence")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ApplicableOccurrence", value)
            End Set
        End Property


        Public Property [HasPropertySets] As List(Of IfcPropertySetDefinition)
            Get
                ' A fresh list is built on every read, so adding to or removing from the returned
                ' list changes nothing stored; assign a list to the property instead.
                Dim rowList = New List(Of IfcPropertySetDefinition)

                Dim rList As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = GetReferencedRowList("HasPropertySets")
                ' A Nothing or empty reference list yields an empty list, never Nothing.
                If Not rList Is Nothing AndAlso rList.Count > 0 Then
                    For Each r As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row In rList
                        Dim w As Ifc2x3Base = Factory.GetWrapper(r)
                        ' Rows that do not wrap to a property set are skipped silently; with three
                        ' stored rows of which one wraps to another type, the getter returns two
                        ' items.
                        If Not w Is Nothing AndAlso TypeOf w Is IfcPropertySetDefinition Then
                            rowList.Add(DirectCast(w, IfcPropertySetDefinition))
                        End If
                    Next
                End If

                Return rowList
            End Get
            Set(value As List(Of IfcPropertySetDefinition))
                Dim rowList = New List(Of Row)

                ' Iterating a Nothing value throws, and every item must be non-Nothing because its
                ' Row is read; the stored rows keep the list's order.
                For Each o In value
                    rowList.Add(o.Row)
                Next

                ' The whole reference list is replaced by the new rows; an empty value stores an
                ' empty list.
                SetReferencedRowList("HasPropertySets", rowList)
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Used as a base class, so it also exposes a protected chaining constructor.
    ''' </summary>
    Public Class IfcTypeProduct
        Inherits IfcTypeObject


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Forwards the flag to IfcTypeObject's protected constructor, which also sets no table,
        ''' keeping table binding with the most-derived class.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)

        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcTypeProduct"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [RepresentationMaps] As List(Of IfcRepresentationMap)
            Get
                ' Follows the same rebuild-and-filter steps as HasPropertySets, keeping only
                ' wrappers that are IfcRepresentationMap.
                Dim rowList = New List(Of IfcRepresentationMap)

                Dim rList As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = GetReferencedRowList("RepresentationMaps")
                If Not rList Is Nothing AndAlso rList.Count > 0 Then
                    For Each r As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row In rList
                        Dim w As Ifc2x3Base = Factory.GetWrapper(r)
                        If Not w Is Nothing AndAlso TypeOf w Is IfcRepresentationMap Then
                            rowList.Add(DirectCast(w, IfcRepresentationMap))
                        End If
                    Next
                End If

                Return rowList
            End Get
            Set(value As List(Of IfcRepresentationMap))
                ' Same rules as the HasPropertySets setter: no Nothing list or items, order kept,
                ' whole list replaced.
                Dim rowList = New List(Of Row)

                For Each o In value
                    rowList.Add(o.Row)
                Next

                SetReferencedRowList("RepresentationMaps", rowList)
            End Set
        End Property
        ''' <summary>
        ''' A plain string column, read and written by name like the other scalar attributes.
        ''' </summary>
        Public Property [Tag] As String
            Get
                Return GetStringValue("Tag")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Tag", value)
            End Set
        End Property
#End Region
    End Class

    Public Class IfcUnitaryEquipmentType
        Inherits IfcEnergyConversionDeviceType


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcUnitaryEquipmentType"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [PredefinedType] As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Derives directly from Ifc2x3Base, so Units is typed with that base class rather than a
    ''' specific unit class.
    ''' </summary>
    Public Class IfcUnitAssignment
        Inherits Ifc2x3Base


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            ' Calls the parameterless base constructor instead of passing True, then binds the
            ' IfcUnitAssignment table as the other classes do.
            MyBase.New()

            SetTable(model.Tables("IfcUnitAssignment"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [Units] As List(Of Ifc2x3Base)
            Get
                Dim rowList = New List(Of Ifc2x3Base)

                Dim rList As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = GetReferencedRowList("Units")
                If Not rList Is Nothing AndAlso rList.Count > 0 Then
                    For Each r As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row In rList
                        Dim w As Ifc2x3Base = Factory.GetWrapper(r)
                        ' w is already declared as Ifc2x3Base, so the TypeOf test passes for any
                        ' wrapper, and only Nothing results are dropped.
                        If Not w Is Nothing AndAlso TypeOf w Is Ifc2x3Base Then
                            rowList.Add(w)
                        End If
                    Next
                End If

                Return rowList
            End Get
            Set(value As List(Of Ifc2x3Base))
                Dim rowList = New List(Of Row)

                ' Any Ifc2x3Base can be stored here; the list must not be Nothing, and neither may
                ' any item in it.
                For Each o In value
                    rowList.Add(o.Row)
                Next

                SetReferencedRowList("Units", rowList)
            End Set
        End Property


#End Region
    End Class


    ''' <summary>
    ''' Adds no attributes beyond IfcParameterizedProfileDef.
    ''' </summary>
    Public Class IfcUShapeProfileDef
        Inherits IfcParameterizedProfileDef


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcUShapeProfileDef"), False)
        End Sub
#End Region

#Region "Attributes"
#End Region
    End Class


    ''' <summary>
    ''' Derives from IfcFlowControllerType rather than IfcEnergyConversionDeviceType, but exposes
    ''' PredefinedType in the same way.
    ''' </summary>
    Public Class IfcValveType
        Inherits IfcFlowControllerType


#Region "Constructors"
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcValveType"), False)
        End Sub
#End Region

#Region "Attributes"
        Public Property [PredefinedType] As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                ' A string column, with the same read and write path as the other PredefinedType
                ' properties.
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
#End Region
    End Class


End Namespace
