' Maps equipment, material and product construction resources onto DataCube rows, sharing their
' common attributes through an abstract base derived from IfcResource. The base cannot be created
' directly. Each concrete class either wraps a given Row or, given a Model, runs the base chain's
' Boolean constructor and then binds to its own schema table with SetTable. Attribute reads and
' writes go through the inherited row accessors. References are rebuilt into wrappers through
' Factory.GetWrapper on each read.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ''' <summary>
    ''' Holds the attributes shared by the three concrete construction resources; its constructors
    ''' are Protected, so only subclasses call them.
    ''' </summary>
    Public MustInherit Class IfcConstructionResource
        Inherits IfcResource

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Passes the flag unchanged to IfcResource; the concrete Model constructors call this with
        ''' True before binding their table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Property ResourceIdentifier As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.ResourceIdentifier)
            End Get
            Set
                SetStringValueIfChanged(
                    Ifc2x3AttributeNames.ResourceIdentifier, value)
            End Set
        End Property

        Public Property ResourceGroup As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.ResourceGroup)
            End Get
            Set
                SetStringValueIfChanged(Ifc2x3AttributeNames.ResourceGroup, value)
            End Set
        End Property

        Public Property ResourceConsumption As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.ResourceConsumption)
            End Get
            Set
                SetStringValueIfChanged(
                    Ifc2x3AttributeNames.ResourceConsumption, value)
            End Set
        End Property

        Public Property BaseQuantity As IfcMeasureWithUnit
            Get
                Dim result As IfcMeasureWithUnit
                ' Gives Nothing when the referenced row does not wrap to an IfcMeasureWithUnit;
                ' the setter needs a non-Nothing value because it reads value.Row.
                Dim wrapper As Ifc2x3Base = Factory.GetWrapper(
                    GetReferencedRow(Ifc2x3AttributeNames.BaseQuantity))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcMeasureWithUnit Then
                    result = CType(wrapper, IfcMeasureWithUnit)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set
                SetReferencedRow(Ifc2x3AttributeNames.BaseQuantity, value.Row)
            End Set
        End Property

    End Class

    Public Class IfcConstructionEquipmentResource
        Inherits IfcConstructionResource

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' No row exists at this point, so the Boolean base constructor runs first and the
            ' table for this entity is bound afterwards.
            MyBase.New(True)
            Dim table = model.Tables(SchemaNames.IfcConstructionEquipmentResource)
            SetTable(table, False)
        End Sub

    End Class

    Public Class IfcConstructionMaterialResource
        Inherits IfcConstructionResource

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(SchemaNames.IfcConstructionMaterialResource)
            SetTable(table, False)
        End Sub

        Public Property Suppliers As List(Of Ifc2x3Base)
            Get
                Dim result As New List(Of Ifc2x3Base)
                Dim rows As List(Of Row) = GetReferencedRowList(
                    Ifc2x3AttributeNames.Suppliers)
                Dim wrapper As Ifc2x3Base
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each currentRow In rows
                        wrapper = Factory.GetWrapper(currentRow)
                        ' Any wrapper the factory returns is kept, since the Ifc2x3Base test only
                        ' filters out Nothing; a new list is returned each read, so edits to it
                        ' are not stored.
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is Ifc2x3Base Then
                            result.Add(wrapper)
                        End If
                    Next
                End If
                Return result
            End Get
            Set
                ' Stores the Row of each supplier in order; a Nothing list or element fails here.
                Dim rowList = New List(Of Row)
                For Each ifcObject In value
                    rowList.Add(ifcObject.Row)
                Next
                SetReferencedRowList(
                    Ifc2x3AttributeNames.Suppliers, rowList)
            End Set
        End Property

        ''' <summary>
        ''' Typed Double? so Nothing can pass to and from the double accessors.
        ''' </summary>
        Public Property UsageRatio As Double?
            Get
                Return GetDoubleValue(Ifc2x3AttributeNames.UsageRatio)
            End Get
            Set
                SetDoubleValueIfChanged(
                    Ifc2x3AttributeNames.UsageRatio, value)
            End Set
        End Property

    End Class

    Public Class IfcConstructionProductResource
        Inherits IfcConstructionResource

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(SchemaNames.IfcConstructionProductResource)
            SetTable(table, False)
        End Sub

    End Class

End Namespace
