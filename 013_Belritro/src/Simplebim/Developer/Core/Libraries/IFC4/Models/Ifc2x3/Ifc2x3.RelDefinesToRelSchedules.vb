Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Ifc = Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ''' <summary>
    ''' Provides the ability to associate property set definitions to objects.
    ''' </summary>
    Public Class IfcRelDefinesByProperties
        Inherits IfcRelDefines

        ''' <summary>
        ''' Wraps an existing row; no table lookup is done here.
        ''' </summary>
        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets a subclass skip this class's table binding and bind to its own entity table
        ''' instead. IfcRelOverridesProperties depends on this through MyBase.New(True), since True
        ''' matches no other constructor here.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            ' Every model constructor keeps this order: base construction with True, then lookup
            ' of the table named by this entity's EntityName, then SetTable. That way the new
            ' wrapper is attached to the table of this exact entity.
            MyBase.New(True)
            Dim table = model.Tables(IfcRelDefinesByPropertiesMEM.EntityName)
            SetTable(table, False)
        End Sub

        ' MEMBERS ***************************************************************************************************************

        ''' <summary>
        ''' Definition of a set of properties.
        ''' </summary>
        Public Property RelatingPropertyDefinition As IfcPropertySetDefinition
            Get
                ' TryCast gives Nothing instead of throwing when the referenced row wraps to a
                ' type other than IfcPropertySetDefinition.
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelDefinesByPropertiesMEM.RelatingPropertyDefinition)), IfcPropertySetDefinition)
            End Get
            Set(value As IfcPropertySetDefinition)
                ' value.Row is read without a check, so assigning Nothing throws
                ' NullReferenceException. This setter cannot clear the reference.
                SetReferencedRow(IfcRelDefinesByPropertiesMEM.RelatingPropertyDefinition, value.Row)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Provides the ability to associate particular type information to objects. IfcRelDefinesByType is provided to explicitly state 
    ''' the type of an object, and its assignment acts as an override to any type information assigned through the IfcTypeObject concept.
    ''' </summary>
    Public Class IfcRelDefinesByType
        Inherits IfcRelDefines

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcRelDefinesByTypeMEM.EntityName)
            SetTable(table, False)
        End Sub

        ' MEMBERS ***************************************************************************************************************

        ''' <summary>
        ''' Defines particular type information that applies to occurrences, that inherit from the type through the IfcTypeObject concept.
        ''' </summary>
        ''' <remarks>usage: This attribute is used to explicitly assign type information, giving it a higher priority in type instance 
        ''' resolution.</remarks>
        Public Property RelatingType As IfcTypeObject
            Get
                ' Gives Nothing when the referenced row does not wrap to an IfcTypeObject.
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelDefinesByTypeMEM.RelatingType)), IfcTypeObject)
            End Get
            Set(value As IfcTypeObject)
                ' Assigning Nothing throws NullReferenceException, because value.Row is read
                ' without a check.
                SetReferencedRow(IfcRelDefinesByTypeMEM.RelatingType, value.Row)
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Definition of a relationship between a void element and elements that fill that void (e.g. a window or door that fill a wall opening element).
    ''' </summary>
    Public Class IfcRelFillsElement
        Inherits IfcRelConnects

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcRelFillsElementMEM.EntityName)
            SetTable(table, False)
        End Sub

        ' MEMBERS ***************************************************************************************************************
        ''' <summary>
        ''' The relating opening element.
        ''' </summary>
        Public Property RelatingOpeningElement As IfcOpeningElement
            Get
                ' Gives Nothing when the referenced row does not wrap to an IfcOpeningElement.
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelFillsElementMEM.RelatingOpeningElement)), _
                    IfcOpeningElement)
            End Get
            Set(value As IfcOpeningElement)
                ' Assigning Nothing throws, because value.Row is read without a check. The same
                ' holds for every single-reference setter in this file.
                SetReferencedRow(IfcRelFillsElementMEM.RelatingOpeningElement, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' The related building element.
        ''' </summary>
        Public Property RelatedBuildingElement As IfcElement
            Get
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelFillsElementMEM.RelatedBuildingElement)), _
                    IfcElement)
            End Get
            Set(value As IfcElement)
                SetReferencedRow(IfcRelFillsElementMEM.RelatedBuildingElement, value.Row)
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Provides the ability to relate multiple IfcDistributionControlElements to a single IfcDistributionFlowElement to specify 
    ''' how flow is being controlled within a distribution network. It may be used to assign either physical control elements, such as valves, 
    ''' or intangible controls that describe physical, hardware or software components which automatically regulate the flow of material or 
    ''' energy through a distribution system. The simple assignment to a flow element shall be used, if no further description is given 
    ''' through the IfcControl concept.
    ''' </summary>
    ''' <remarks>Validation rules: DistributionFlowElements (except for ducts and pipes which can bend) shall not be connected to three or 
    ''' more ports.</remarks>
    Public Class IfcRelFlowControlElements
        Inherits IfcRelConnects

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcRelFlowControlElementsMEM.EntityName)
            SetTable(table, False)
        End Sub

        ' MEMBERS ***************************************************************************************************************
        Public Property RelatedControlElements As List(Of IfcDistributionControlElement)
            Get
                ' A new list is built on every read, so adding or removing items in the returned
                ' list does not change the model. Assign a whole list back through the setter
                ' instead.
                Dim res As New List(Of IfcDistributionControlElement)
                Dim ref = GetReferencedRowList(IfcRelFlowControlElementsMEM.RelatedControlElements)
                ' A missing or empty reference list yields an empty result, never Nothing.
                If ref IsNot Nothing AndAlso ref.Count > 0 Then
                    For Each r In ref
                        Dim element = factory.GetWrapper(r)
                        ' Rows whose wrapper is not an IfcDistributionControlElement are skipped
                        ' without error, so the result can be shorter than the stored reference
                        ' list. The stored order is kept.
                        If element IsNot Nothing AndAlso (TypeOf element Is IfcDistributionControlElement) Then
                            res.Add(DirectCast(element, IfcDistributionControlElement))
                        End If
                    Next
                End If
                Return res
            End Get
            Set(value As List(Of IfcDistributionControlElement))
                ' The setter replaces the whole reference list with the rows of the given items,
                ' in the given order and with any duplicates. A Nothing list or a Nothing item
                ' throws NullReferenceException before anything is written.
                Dim newValue As New List(Of Row)
                For Each item In value
                    newValue.Add(item.Row)
                Next
                SetReferencedRowList(IfcRelFlowControlElementsMEM.RelatedControlElements, newValue)
            End Set
        End Property

        Public Property RelatingFlowElement As IfcDistributionFlowElement
            Get
                ' Gives Nothing when the referenced row does not wrap to an
                ' IfcDistributionFlowElement.
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelFlowControlElementsMEM.RelatingFlowElement)), _
                    IfcDistributionFlowElement)
            End Get
            Set(value As IfcDistributionFlowElement)
                SetReferencedRow(IfcRelFlowControlElementsMEM.RelatingFlowElement, value.Row)
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Links a relating and a related IfcSpaceProgram, with a location in the spatial structure and
    ''' an importance rating.
    ''' </summary>
    Public Class IfcRelInteractionRequirements
        Inherits IfcRelConnects

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcRelInteractionRequirementsMEM.EntityName)
            SetTable(table, False)
        End Sub

        ' MEMBERS ***************************************************************************************************************
        ''' <summary>
        ''' A value indicating the relative importance of the interaction requirements. Defines the importance of the criteria and can 
        '''   range from "1.0", criteria mandatory, to "0.0", criteria not relevant.
        ''' </summary>
        Public Property ImportanceRating As Double?
            Get
                Return GetDoubleValue(IfcRelInteractionRequirementsMEM.ImportanceRating)
            End Get
            Set(value As Double?)
                ' Nothing is passed on unchanged. This setter does no range check of its own
                ' against the 0.0 to 1.0 scale in the summary.
                SetDoubleValueIfChanged(IfcRelInteractionRequirementsMEM.ImportanceRating, value)
            End Set
        End Property

        ''' <summary>
        ''' Denotes if the interaction requirements applies to one specific node in the spatial structure or holds for all related spatial structure elements.
        ''' </summary>
        Public Property LocationOfInteraction As IfcSpatialStructureElement
            Get
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelInteractionRequirementsMEM.LocationOfInteraction)), _
                    IfcSpatialStructureElement)
            End Get
            Set(value As IfcSpatialStructureElement)
                SetReferencedRow(IfcRelInteractionRequirementsMEM.LocationOfInteraction, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Related spatial structure element representing a space or zone holding the space program.
        ''' </summary>
        Public Property RelatedSpaceProgram As IfcSpaceProgram
            Get
                ' Both ends are typed IfcSpaceProgram, so swapping them gives no type error. Only
                ' the member key decides which end a row is stored in.
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelInteractionRequirementsMEM.RelatedSpaceProgram)), _
                    IfcSpaceProgram)
            End Get
            Set(value As IfcSpaceProgram)
                SetReferencedRow(IfcRelInteractionRequirementsMEM.RelatedSpaceProgram, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Space program generating the space program requirements.
        ''' </summary>
        Public Property RelatingSpaceProgram As IfcSpaceProgram
            Get
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelInteractionRequirementsMEM.RelatingSpaceProgram)), _
                    IfcSpaceProgram)
            End Get
            Set(value As IfcSpaceProgram)
                SetReferencedRow(IfcRelInteractionRequirementsMEM.RelatingSpaceProgram, value.Row)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The objectified relationship IfcRelNests is the container element for the establishment of whole subpart decompositions of objects.
    ''' </summary>
    Public Class IfcRelNests
        Inherits IfcRelDecomposes

        ''' <summary>
        ''' Adds no members. Everything it exposes comes from IfcRelDecomposes; only the table
        ''' binding differs.
        ''' </summary>
        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcRelNestsMEM.EntityName)
            SetTable(table, False)
        End Sub

    End Class


    ''' <summary>
    ''' Definition of a relationship between a space and persons or organizations that occupy that space.
    ''' </summary>
    Public Class IfcRelOccupiesSpaces
        Inherits IfcRelAssignsToActor

        ''' <summary>
        ''' Adds no members. Everything it exposes comes from IfcRelAssignsToActor; only the table
        ''' binding differs.
        ''' </summary>
        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcRelOccupiesSpacesMEM.EntityName)
            SetTable(table, False)
        End Sub

    End Class


    ''' <summary>
    ''' Provides the ability to override property values of a particular property set for a specific occurrence or type.
    ''' </summary>
    Public Class IfcRelOverridesProperties
        Inherits IfcRelDefinesByProperties

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' This reaches the protected Boolean constructor of IfcRelDefinesByProperties. The
            ' wrapper is therefore bound only to the overrides table looked up next, not to the
            ' table of its base entity.
            MyBase.New(True)
            Dim table = model.Tables(IfcRelOverridesPropertiesMEM.EntityName)
            SetTable(table, False)
        End Sub

        ' MEMBERS ***************************************************************************************************************

        ''' <summary>
        ''' The particular properties that are used to override the properties within an IfcPropertySet.
        ''' </summary>
        Public Property OverridingProperties As List(Of IfcProperty)
            Get
                ' Same rules as RelatedControlElements: a fresh list on each read, and an empty
                ' result when nothing is stored.
                Dim res As New List(Of IfcProperty)
                Dim ref = GetReferencedRowList(IfcRelOverridesPropertiesMEM.OverridingProperties)
                If ref IsNot Nothing AndAlso ref.Count > 0 Then
                    For Each r In ref
                        Dim element = factory.GetWrapper(r)
                        ' Rows that do not wrap to an IfcProperty are left out, so two stored
                        ' references with one of another type give a list of one.
                        If element IsNot Nothing AndAlso (TypeOf element Is IfcProperty) Then
                            res.Add(DirectCast(element, IfcProperty))
                        End If
                    Next
                End If
                Return res
            End Get
            Set(value As List(Of IfcProperty))
                ' The whole list is replaced, and a Nothing list or item throws before the write.
                Dim newValue As New List(Of Row)
                For Each item In value
                    newValue.Add(item.Row)
                Next
                SetReferencedRowList(IfcRelOverridesPropertiesMEM.OverridingProperties, newValue)
            End Set
        End Property
    End Class


    ''' <summary>
    ''' The IfcRelProjectsElement establishes a dependency relationship between a projecting element and an element that is being projected in the 
    ''' course of forming a composite real estate object.
    ''' </summary>
    Public Class IfcRelProjectsElement
        Inherits IfcRelConnects

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcRelProjectsElementMEM.EntityName)
            SetTable(table, False)
        End Sub

        ' MEMBERS ***************************************************************************************************************
        Public Property RelatingElement As IfcElement
            Get
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelProjectsElementMEM.RelatingElement)), _
                    IfcElement)
            End Get
            Set(value As IfcElement)
                SetReferencedRow(IfcRelProjectsElementMEM.RelatingElement, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Typed IfcFeatureElementAddition. A row that wraps to any other feature element reads
        ''' back as Nothing.
        ''' </summary>
        Public Property RelatedFeatureElement As IfcFeatureElementAddition
            Get
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelProjectsElementMEM.RelatedFeatureElement)), _
                    IfcFeatureElementAddition)
            End Get
            Set(value As IfcFeatureElementAddition)
                SetReferencedRow(IfcRelProjectsElementMEM.RelatedFeatureElement, value.Row)
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Assigns objects to their spatial container in the project's spatial structure hierarchy.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    '''   <item>Spatial structure elements shall be used to assign products to the spatial structure, all elements shall be assigned to the building.</item>
    '''   <item>The IfcRelReferencedInSpatialStructure is subject to rules.</item>
    ''' </list>
    ''' </remarks>
    Public Class IfcRelReferencedInSpatialStructure
        Inherits IfcRelConnects

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcRelReferencedInSpatialStructureMEM.EntityName)
            SetTable(table, False)
        End Sub

        ' MEMBERS ***************************************************************************************************************
        ''' <summary>
        ''' The products that are assigned to the spatial structure, the spatial structure elements shall be used to define the spatial containment hierarchy.
        ''' </summary>
        Public Property RelatedElements As List(Of IfcProduct)
            Get
                ' Same rules as the other list properties: a fresh list on each read, and an empty
                ' result when nothing is stored.
                Dim res As New List(Of IfcProduct)
                Dim ref = GetReferencedRowList(IfcRelReferencedInSpatialStructureMEM.RelatedElements)
                If ref IsNot Nothing AndAlso ref.Count > 0 Then
                    For Each r In ref
                        Dim element = factory.GetWrapper(r)
                        ' Rows that do not wrap to an IfcProduct are dropped without error.
                        If element IsNot Nothing AndAlso (TypeOf element Is IfcProduct) Then
                            res.Add(DirectCast(element, IfcProduct))
                        End If
                    Next
                End If
                Return res
            End Get
            Set(value As List(Of IfcProduct))
                ' The whole list is replaced, and a Nothing list or item throws before the write.
                Dim newValue As New List(Of Row)
                For Each item In value
                    newValue.Add(item.Row)
                Next
                SetReferencedRowList(IfcRelReferencedInSpatialStructureMEM.RelatedElements, newValue)
            End Set
        End Property

        ''' <summary>
        ''' The structure in which assignment is identified.
        ''' </summary>
        Public Property RelatingStructure As IfcSpatialStructureElement
            Get
                ' Gives Nothing when the referenced row does not wrap to an
                ' IfcSpatialStructureElement.
                Return TryCast(factory.GetWrapper(GetReferencedRow(IfcRelReferencedInSpatialStructureMEM.RelatingStructure)), _
                    IfcSpatialStructureElement)
            End Get
            Set(value As IfcSpatialStructureElement)
                SetReferencedRow(IfcRelReferencedInSpatialStructureMEM.RelatingStructure, value.Row)
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Definition of a relationship between a cost item and a cost schedule.
    ''' </summary>
    Public Class IfcRelSchedulesCostItems
        Inherits IfcRelAssignsToControl

        ''' <summary>
        ''' Adds no members. Everything it exposes comes from IfcRelAssignsToControl; only the table
        ''' binding differs.
        ''' </summary>
        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcRelSchedulesCostItemsMEM.EntityName)
            SetTable(table, False)
        End Sub

    End Class

End Namespace
