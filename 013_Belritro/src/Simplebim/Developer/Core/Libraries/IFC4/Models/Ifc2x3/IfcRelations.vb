Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Semantic.Serialization
Imports Belritro.Simplebim.Developer.Core.Application.Helpers


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


	''' <summary>
	'''Definition from IFC4.3:
	'''Interfaces to structural analysis for a connection that connects a structural analysis model to a physical structural element.
	'''</summary>
	Public Class IfcRelConnectsStructuralMember
		Inherits IfcRelConnects

		''' <summary>
		'''Constructor using specified <see cref="Row"/>
		'''</summary>
		''' <param name="row"></param>
		Public Sub New(ByVal row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		'''Dummy constructor used only to create blueprints
		'''</summary>
		''' <param name="dummy"></param>
		Protected Sub New(ByVal dummy As Boolean)
			' Protected so that subclasses such as IfcRelConnectsWithEccentricity can build a
			' blueprint without a row and then bind their own table.
			MyBase.New(dummy)
		End Sub

		''' <summary>
		'''Dummy constructor for pre-creating blueprints.
		'''</summary>
		Public Sub New(ByVal model As Model)
			' Uses the dummy base constructor so that no row is needed; the instance is bound to
			' its entity table instead of to a row.
			MyBase.New(True)
			' The identifier chooses this class's table. Each blueprint class uses its own, and
			' the subclass below binds a different one.
			Dim table As Table = model.Tables(3758)
			SetTable(table, False)
		End Sub


		''' <summary>
		'''Definition from IFC2x3: Reference to the structural member to be connected.
		'''</summary>
		Public Property RelatingStructuralMember As IfcStructuralMember
			Get
				' Returns Nothing both when no row is referenced and when the referenced row wraps
				' to something other than an IfcStructuralMember, so a reference of the wrong type
				' reads as absent instead of throwing.
				Dim result As IfcStructuralMember
				' The identifier read here must match the one the setter writes; otherwise values
				' set through this property could not be read back.
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(3830))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcStructuralMember Then
					result = CType(wrapper, IfcStructuralMember)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcStructuralMember)
				' value must not be Nothing: its Row is read without a check, so passing Nothing
				' raises a NullReferenceException instead of clearing the reference.
				SetReferencedRow(3830, value.Row)
			End Set
		End Property

		''' <summary>
		'''Definition from IFC2x3: Reference to the structural connection to which a structural member is connected.
		'''</summary>
		Public Property RelatedStructuralConnection As IfcStructuralConnection
			Get
				Dim result As IfcStructuralConnection
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(3958))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcStructuralConnection Then
					result = CType(wrapper, IfcStructuralConnection)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcStructuralConnection)
				SetReferencedRow(3958, value.Row)
			End Set
		End Property

		''' <summary>
		'''Definition from IFC2x3: Condition governing the structural action in the structural member at the connection to the structural connection or within a local coordinate system at the connection. If attribute not present, the value may not be fully defined.
		'''OPTIONAL
		'''</summary>
		Public Property AppliedCondition As IfcBoundaryCondition
			Get
				Dim result As IfcBoundaryCondition
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(4022))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcBoundaryCondition Then
					result = CType(wrapper, IfcBoundaryCondition)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcBoundaryCondition)
				' Same precondition as the other setters: value must not be Nothing, even though
				' the attribute is marked OPTIONAL.
				SetReferencedRow(4022, value.Row)
			End Set
		End Property

		''' <summary>
		'''Definition from IFC2x3: Optional additional condition with respect to the disconnection at an end of the structural member.
		'''OPTIONAL
		'''</summary>
		Public Property AdditionalConditions As IfcStructuralConnectionCondition
			Get
				Dim result As IfcStructuralConnectionCondition
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(4084))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcStructuralConnectionCondition Then
					result = CType(wrapper, IfcStructuralConnectionCondition)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcStructuralConnectionCondition)
				' Same precondition as the other setters: value must not be Nothing, even though
				' the attribute is marked OPTIONAL.
				SetReferencedRow(4084, value.Row)
			End Set
		End Property

		''' <summary>
		'''Definition from IFC2x3: Coordinate system in which the condition is defined at the connection to the structural connection.
		'''</summary>
		Public Property ConditionCoordinateSystem As IfcAxis2Placement3D
			Get
				Dim result As IfcAxis2Placement3D
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(4146))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcAxis2Placement3D Then
					result = CType(wrapper, IfcAxis2Placement3D)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcAxis2Placement3D)
				SetReferencedRow(4146, value.Row)
			End Set
		End Property


	End Class

	''' <summary>
	'''Definition from IFC4.3:
	'''Predefined type for relating structural members with structural connections taking into account eccentricity.
	'''</summary>
	Public Class IfcRelConnectsWithEccentricity
		Inherits IfcRelConnectsStructuralMember

		''' <summary>
		'''Constructor using specified <see cref="Row"/>
		'''</summary>
		''' <param name="row"></param>
		Public Sub New(ByVal row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		'''Dummy constructor for pre-creating blueprints.
		'''</summary>
		Public Sub New(ByVal model As Model)
			' Uses the Protected dummy constructor of IfcRelConnectsStructuralMember rather than
			' its New(model), which would first bind the base class table; this class binds its
			' own table on the next lines.
			MyBase.New(True)
			Dim table As Table = model.Tables(3900)
			SetTable(table, False)
		End Sub


		''' <summary>
		'''Definition from IFC2x3: Offset of the structural member. The offset may either be from the connection point to the start of the local structural member axis, or from a location along the length of the structural member to the connection point.
		'''</summary>
		Public Property ConnectionConstraint As IfcConnectionGeometry
			Get
				Dim result As IfcConnectionGeometry
				' Inherited members keep their own identifiers; only this added attribute is
				' stored under a column specific to this class.
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(4322))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcConnectionGeometry Then
					result = CType(wrapper, IfcConnectionGeometry)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcConnectionGeometry)
				SetReferencedRow(4322, value.Row)
			End Set
		End Property


	End Class

	''' <summary>
	'''Definition from IFC4.3:
	'''Specialisation of the relationship, which is used to express connections between physical elements with a realizing element (or element assembly). This is express in addition to the general connectivity in terms of ports.
	'''</summary>
	Public Class IfcRelConnectsWithRealizingElements
		Inherits IfcRelConnectsElements

		''' <summary>
		'''Constructor using specified <see cref="Row"/>
		'''</summary>
		''' <param name="row"></param>
		Public Sub New(ByVal row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		'''Dummy constructor for pre-creating blueprints.
		'''</summary>
		Public Sub New(ByVal model As Model)
			MyBase.New(True)
			' Binds this subclass's own table; the table of IfcRelConnectsElements is never
			' selected here.
			Dim table As Table = model.Tables(3966)
			SetTable(table, False)
		End Sub


		''' <summary>
		'''Definition from IFC2x3: References to the elements that realise the full connectivity from the element at the from side to the element at the to side of the relationship (gapFree). This connectivity may apply in case where a normal connection relationship cannot connecting one realizing element with the adjacent elements and needs for instance another element in between (for instance a physical cable over many rigid connections - where the cable is the element inbetween - or a valve inbetween two pipe elements).
		'''IFC4.3:
		'''References to the elements that realise the full connectivity from the element at the from side to the element at the to side of the relationship (gapless). This connectivity may apply in case where a normal connection relationship cannot connecting one realizing element with the adjacent elements and needs for instance another element in between (for instance a physical cable over many rigid connections - where the cable is the element inbetween - or a valve inbetween two pipe elements).
		'''OPTIONAL
		'''</summary>
		Public Property RealizingElements As List(Of IfcElement)
            Get
                ' A new list is built on every read, so adding to or removing from the returned
                ' list leaves the model unchanged; assign the edited list back through the setter.
                ' The result is never Nothing: with no stored references it is simply empty.
                Dim resultList As New List(Of IfcElement)
                Dim rows As List(Of Row) = GetReferencedRowList(4382)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each row As Row In rows
                        Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
                        ' Rows with no wrapper, or whose wrapper is not an IfcElement, are left
                        ' out without notice, so the returned count can be lower than the number
                        ' of stored references.
                        If wrapper IsNot Nothing AndAlso TypeOf(wrapper) Is IfcElement Then
                            ' The wrapper is typed Ifc2x3Base but is added to a List(Of
                            ' IfcElement) through an implicit narrowing conversion. The TypeOf
                            ' test just above is what keeps that conversion from failing, so it
                            ' has to stay in front of this Add.
                            resultList.Add(wrapper)
                        End If
                    Next
                End If
                Return resultList
            End Get
			Set(value As List(Of IfcElement))
                ' The order of value is kept and duplicate items are passed on unchanged. value
                ' must not be Nothing and must not contain Nothing, because the loop reads each
                ' item's Row directly.
                Dim resultList As New List(Of Row)
                For Each item As IfcElement In value
                    resultList.Add(item.Row)
                Next
                ' An empty list is still passed on, as an empty row list.
                SetReferencedRowList(4382, resultList)
            End Set
		End Property

		''' <summary>
		'''Definition from IFC2x3: For verification and query purposes it is necessary to specify this connection type. Such type name may be globally unique so that all partners that exchange a model view that includes all style definitions may identify the proper element type by its name. This way, a model view can be defined that includes only the definition of the representation and style definitions while the element type definitions themselves are part of a commonly shared external building smart project workspace. That library would include the definition of globally unique element type definitions.
		'''OPTIONAL
		'''</summary>
		Public Property ConnectionType As String
			Get
				Return GetStringValue(4406)
			End Get
			Set(value As String)
				SetStringValueIfChanged(4406, value)
			End Set
		End Property


	End Class

	''' <summary>
	'''Definition from IFC4.3:
	'''The spatial containment relationship is utilised for the declaration of the containment of any products, e.g. elements or systems, within a particular spatial structure. The spatial structure elements currently defined are: site, building, building storey and space.
	'''The relationship is a one-to-many relationship to allow a decomposition of a building by building storeys, or a decomposition of a storey by spaces. Products can be contained in any one spatial structure element (the relating structure). The same element may not be contained in more than one spatial structure element.
	'''Examples - the following may be the spatial structure decomposition (spatial containments) of building design models:
	'''Site spatial containments:
	'''- A single site (e.g. campus) contains single buildings (e.g. hangar) (structure)
	'''Building spatial containments:
	'''- A single building (e.g. academic building) contains floors (structure)
	'''- A single building (e.g. ventilation duct network) contains the ducts (layout network)
	'''Building Storey spatial containments:
	'''- A floor (e.g. ground floor) contains a wall (structure)
	'''- A floor (e.g. first floor) contains a room that is a space (architecture)
	'''</summary>
	Public Class IfcRelContainedInSpatialStructure
		Inherits IfcRelConnects

		''' <summary>
		'''Constructor using specified <see cref="Row"/>
		'''</summary>
		''' <param name="row"></param>
		Public Sub New(ByVal row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		'''Dummy constructor for pre-creating blueprints.
		'''</summary>
		Public Sub New(ByVal model As Model)
			MyBase.New(True)
			' Binds the table for spatial containment blueprints; the wrapper has no row until one
			' is supplied through New(row).
			Dim table As Table = model.Tables(4020)
			SetTable(table, False)
		End Sub


		''' <summary>
		'''Definition from IFC2x3: References to the products within the containing structure, i.e. the products contained within the structural element.
		'''</summary>
		Public Property RelatedElements As List(Of IfcProduct)
            Get
                ' Follows the same rules as RealizingElements: a new list per read, never Nothing,
                ' and rows that do not wrap to IfcProduct are left out.
                Dim resultList As New List(Of IfcProduct)
                Dim rows As List(Of Row) = GetReferencedRowList(4576)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each row As Row In rows
                        Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
                        If wrapper IsNot Nothing AndAlso TypeOf(wrapper) Is IfcProduct Then
                            resultList.Add(wrapper)
                        End If
                    Next
                End If
                Return resultList
            End Get
			Set(value As List(Of IfcProduct))
                ' value and every item in it must not be Nothing. Order and duplicates are kept as
                ' given.
                Dim resultList As New List(Of Row)
                For Each item As IfcProduct In value
                    resultList.Add(item.Row)
                Next
                SetReferencedRowList(4576, resultList)
            End Set
		End Property

		''' <summary>
		'''Definition from IFC2x3: Reference to the spatial structural element in which building products are contained.
		'''</summary>
		Public Property RelatingStructure As IfcSpatialStructureElement
			Get
				Dim result As IfcSpatialStructureElement
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(4654))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcSpatialStructureElement Then
					result = CType(wrapper, IfcSpatialStructureElement)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcSpatialStructureElement)
				' value must not be Nothing; its Row is read directly.
				SetReferencedRow(4654, value.Row)
			End Set
		End Property


	End Class

	''' <summary>
	'''Definition from IFC4.3:
	'''The relationship between an element and one or more covering elements is expressed by the relationship entity IfcRelCoversBldgElements.
	'''</summary>
	Public Class IfcRelCoversBldgElements
		Inherits IfcRelConnects

		''' <summary>
		'''Constructor using specified <see cref="Row"/>
		'''</summary>
		''' <param name="row"></param>
		Public Sub New(ByVal row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		'''Dummy constructor for pre-creating blueprints.
		'''</summary>
		Public Sub New(ByVal model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(4088)
			SetTable(table, False)
		End Sub


		''' <summary>
		'''Definition from IFC2x3: Reference to the building element being covered by the covering layer.
		'''</summary>
		Public Property RelatingBuildingElement As IfcElement
			Get
				Dim result As IfcElement
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(4742))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcElement Then
					result = CType(wrapper, IfcElement)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcElement)
				SetReferencedRow(4742, value.Row)
			End Set
		End Property

		''' <summary>
		'''Definition from IFC2x3: Reference to the individual covering elements that cover the building element.
		'''</summary>
		Public Property RelatedCoverings As List(Of IfcCovering)
            Get
                ' A new list per read, never Nothing; rows that do not wrap to IfcCovering are
                ' left out.
                Dim resultList As New List(Of IfcCovering)
                Dim rows As List(Of Row) = GetReferencedRowList(4800)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each row As Row In rows
                        Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
                        If wrapper IsNot Nothing AndAlso TypeOf(wrapper) Is IfcCovering Then
                            resultList.Add(wrapper)
                        End If
                    Next
                End If
                Return resultList
            End Get
			Set(value As List(Of IfcCovering))
                ' value and every item in it must not be Nothing.
                Dim resultList As New List(Of Row)
                For Each item As IfcCovering In value
                    resultList.Add(item.Row)
                Next
                SetReferencedRowList(4800, resultList)
            End Set
		End Property


	End Class

	''' <summary>
	'''Definition from IFC4.3:
	'''Space coverings may be explicitly defined by identifying the relationship between a space (or space boundary) and the associated space coverings. This association may be used for example to identify, which finishes should be hung on a wall because the wall covers the space (thereby defines the width of the space).
	'''</summary>
	Public Class IfcRelCoversSpaces
		Inherits IfcRelConnects

		''' <summary>
		'''Constructor using specified <see cref="Row"/>
		'''</summary>
		''' <param name="row"></param>
		Public Sub New(ByVal row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		'''Dummy constructor for pre-creating blueprints.
		'''</summary>
		Public Sub New(ByVal model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(4196)
			SetTable(table, False)
		End Sub


		''' <summary>
		'''Definition from IFC2x3: Reference to the space which is bounded by the element that is covered by a covering.
		'''</summary>
		Public Property RelatedSpace As IfcSpace
			Get
				Dim result As IfcSpace
				' Returns Nothing when no space is referenced or when the referenced row does not
				' wrap to an IfcSpace.
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(11414))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcSpace Then
					result = CType(wrapper, IfcSpace)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcSpace)
				SetReferencedRow(11414, value.Row)
			End Set
		End Property

		''' <summary>
		'''Definition from IFC2x3: Reference to the covering applied to the space.
		'''</summary>
		Public Property RelatedCoverings As List(Of IfcCovering)
            Get
                Dim resultList As New List(Of IfcCovering)
                ' This class uses its own column identifier, which differs from the one in
                ' IfcRelCoversBldgElements.RelatedCoverings, because the two classes are bound to
                ' different tables.
                Dim rows As List(Of Row) = GetReferencedRowList(4802)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each row As Row In rows
                        Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
                        If wrapper IsNot Nothing AndAlso TypeOf(wrapper) Is IfcCovering Then
                            resultList.Add(wrapper)
                        End If
                    Next
                End If
                Return resultList
            End Get
			Set(value As List(Of IfcCovering))
                ' value and every item in it must not be Nothing; order is kept as given.
                Dim resultList As New List(Of Row)
                For Each item As IfcCovering In value
                    resultList.Add(item.Row)
                Next
                SetReferencedRowList(4802, resultList)
            End Set
		End Property


	End Class

	''' <summary>
	'''Definition from IFC4.3:
	'''Decomposing relationships (i.e. whole/part relationships) are used to describe breakdown structures. General decomposition (i.e. non-spatial or non-functional decomposition) is used to break down more complex elements (for example assemblies) into very specific and simpler elements (such as parts). The part may be of the very same type as the whole (i.e. homogeneous decomposition) or may be of a different type from the assembly (heterogeneous decomposition), i.e. where each part may serve a different function. A 'super type' SPF for decomposing relations has been added in order to bundle common qualifies, such as Relating* and Related*, as a supertype of IfcRelAggregates and IfcRelNests (to be used for heterogeneous decomposition).
	'''</summary>
	Public MustInherit Class IfcRelDecomposes
		Inherits IfcRelationship

		''' <summary>
		'''Constructor using specified <see cref="Row"/>
		'''</summary>
		''' <param name="row"></param>
		Protected Sub New(ByVal row As Row)
			' Protected because the class is MustInherit; only subclasses such as IfcRelAggregates
			' or IfcRelNests create instances.
			MyBase.New(row)
		End Sub

		''' <summary>
		'''Dummy constructor used only to create blueprints
		'''</summary>
		''' <param name="dummy"></param>
		Protected Sub New(ByVal dummy As Boolean)
			MyBase.New(dummy)
		End Sub


		''' <summary>
		'''Definition from IFC2x3: Reference to the relating object of the decomposition at the whole side of the relationship.
		'''</summary>
		Public Property RelatingObject As IfcObjectDefinition
			Get
				Dim result As IfcObjectDefinition
				' Subclasses inherit this identifier, so every decomposition table has to provide
				' the same column for the whole side.
				Dim wrapper As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(303))
				If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcObjectDefinition Then
					result = CType(wrapper, IfcObjectDefinition)
				Else
					result = Nothing
				End If
				Return result
			End Get
			Set(value As IfcObjectDefinition)
				SetReferencedRow(303, value.Row)
			End Set
		End Property

		''' <summary>
		'''Definition from IFC2x3: Set of references to the related objects at the part side of the decomposition.
		'''</summary>
		Public Property RelatedObjects As List(Of IfcObjectDefinition)
			Get
				Dim resultList As New List(Of IfcObjectDefinition)
				' A new list per read, never Nothing; rows that do not wrap to IfcObjectDefinition
				' are left out.
				Dim rows As List(Of Row) = GetReferencedRowList(311)
				If rows IsNot Nothing AndAlso rows.Count > 0 Then
					For Each row As Row In rows
						Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
						If wrapper IsNot Nothing AndAlso TypeOf(wrapper) Is IfcObjectDefinition Then
							resultList.Add(wrapper)
						End If
					Next
				End If
				Return resultList
			End Get
			Set(value As List(Of IfcObjectDefinition))
				' value and every item in it must not be Nothing. Order and duplicates are kept as
				' given.
				Dim resultList As New List(Of Row)
				For Each item As IfcObjectDefinition In value
					resultList.Add(item.Row)
				Next
				SetReferencedRowList(311, resultList)
			End Set
		End Property


	End Class

	''' <summary>
	'''Definition from IFC4.3:
	'''Supertype for relationships that make statements about objects.
	'''Examples for subclasses are for instance properties or material. Given a specific object such as a wall, its properties or material may be stated.
	'''</summary>
	Public MustInherit Class IfcRelDefines
		Inherits IfcRelationship

		''' <summary>
		'''Constructor using specified <see cref="Row"/>
		'''</summary>
		''' <param name="row"></param>
		Protected Sub New(ByVal row As Row)
			' Protected because the class is MustInherit; only subclasses create instances.
			MyBase.New(row)
		End Sub

		''' <summary>
		'''Dummy constructor used only to create blueprints
		'''</summary>
		''' <param name="dummy"></param>
		Protected Sub New(ByVal dummy As Boolean)
			MyBase.New(dummy)
		End Sub

		''' <summary>
		'''Definition from IFC2x3: Set of objects for which this relationship applies. The subsetting classes IfcRelDefinesByProperties and IfcRelDefinesByType further constrain the elements to be either only elements (IfcElement) or only process (IfcProcess).
		'''</summary>
		Public Property RelatedObjects As List(Of IfcObject)
			Get
				' A new list per read, never Nothing; rows that do not wrap to IfcObject are left
				' out. Subclasses that narrow the allowed types still read through this filter.
				Dim resultList As New List(Of IfcObject)
				Dim rows As List(Of Row) = GetReferencedRowList(1327)
				If rows IsNot Nothing AndAlso rows.Count > 0 Then
					For Each row As Row In rows
						Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
						If wrapper IsNot Nothing AndAlso TypeOf(wrapper) Is IfcObject Then
							resultList.Add(wrapper)
						End If
					Next
				End If
				Return resultList
			End Get
			Set(value As List(Of IfcObject))
				' value and every item in it must not be Nothing. Order and duplicates are kept as
				' given.
				Dim resultList As New List(Of Row)
				For Each item As IfcObject In value
					resultList.Add(item.Row)
				Next
				SetReferencedRowList(1327, resultList)
			End Set
		End Property


	End Class

End Namespace
