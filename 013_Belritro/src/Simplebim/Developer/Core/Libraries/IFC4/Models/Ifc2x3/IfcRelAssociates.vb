Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

' 
'*** IfcRelAssociates ***
'General Definition:
'IfcRelAssociates is a relationship objectified relationship that associates one or many IFC objects with one or many external references, documents, classifications, libraries, material information or a profile property set. Instances of IfcRelAssociates may be used for multiple associations. This is a non-directional 1:M relationship. 
'Formal Propositions:
'No additional where rules must be asserted. 
' 
Public Class IfcRelAssociates
    Inherits IfcRelationship

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Subclass model constructors call MyBase.New(True), which lands on this overload. The base
    ''' then binds no table, and each subclass's own SetTable chooses its table. Keep this overload
    ''' while IfcRelAssociatesAppliedValue and its siblings depend on it.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
	
	''' <summary>
	''' This uses the Boolean base overload because a new wrapper has no row yet. The table is bound
	''' afterwards, so it is always this entity's table and never one chosen by a parent
	''' constructor.
	''' </summary>
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssociates)
        SetTable(table)
    End Sub


	
	'
	'RelatedObjects (from IfcRelAssociates)
	'
    Public Property RelatedObjects As List(Of IfcRoot)
        Get
            ' Each call builds a fresh list, so adding to or removing from the result changes
            ' nothing in the store; assign a list through the setter instead. With no referenced
            ' rows the result is an empty list, never Nothing.
            Dim list_ As New List(Of IfcRoot)
            Dim rows As List(Of DataModel.Row)
            rows = GetReferencedRowList(RelationshipKeys._IfcRelAssociates.RelatedObjects)
            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                For Each row As Row In rows
                    ' Rows for which the factory yields no wrapper, or a wrapper that is not an
                    ' IfcRoot, are dropped silently. The result can therefore hold fewer items
                    ' than the stored references.
                    Dim wrapper As Ifc2x3Base = Factory.GetWrapper(row)
                    If Not wrapper Is Nothing Then
                        ' The TypeOf test is what lets the implicit narrowing from Ifc2x3Base to
                        ' IfcRoot succeed in Add.
                        If TypeOf wrapper Is IfcRoot Then list_.Add(wrapper)
                    End If
                Next
            End If
            Return list_
        End Get
        Set(ByVal list_ As List(Of IfcRoot))
            ' Every element's row is passed to SetReferencedRowList in list order, and an empty
            ' list passes an empty row list. The list and each element must not be Nothing,
            ' because For Each and element.Row dereference them.
            Dim rows As New List(Of DataModel.Row)
            For Each element As IfcRoot In list_
                rows.Add(element.Row)
            Next
            SetReferencedRowList(RelationshipKeys._IfcRelAssociates.RelatedObjects, rows)
        End Set
    End Property


End Class

' 
'*** IfcRelAssociatesAppliedValue ***
'Ifc2x3 Entity Definition:
'IfcRelAssociatesAppliedValue is a relationship objectified relationship that assigns an applied value to an IFC object. If two evaluations are performed on an IFC object, one object of type IfcAppliedValue will be created for each evaluation (e.g. one of type OPERATIONAL and one of type DESIGN). In this case, two occurrences of IfcRelAssociatesAppliedValue will associate them respectively to the same object. This is a non-directional 1:M relationship. 
' 
Public Class IfcRelAssociatesAppliedValue
    Inherits IfcRelAssociates

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        ' MyBase.New(True) resolves to the protected overload of IfcRelAssociates, so only the
        ' SetTable below binds a table.
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssociatesAppliedValue)
        SetTable(table)
    End Sub


	
	'
	'RelatingAppliedValue (from IfcRelAssociatesAppliedValue)
	'
    Public Property RelatingAppliedValue As IfcAppliedValue
        Get
            ' TryCast gives Nothing rather than an exception when the referenced row wraps an
            ' entity of another type.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssociatesAppliedValue.RelatingAppliedValue)), IfcAppliedValue)
        End Get
        Set(ByVal Wrapper_ As IfcAppliedValue)
            ' Wrapper_.Row is read without a check, so Nothing cannot be passed to clear the
            ' reference; it throws before the store is written.
            SetReferencedRow(RelationshipKeys._IfcRelAssociatesAppliedValue.RelatingAppliedValue, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssociatesApproval ***
'Ifc2x3 Entity Definition:
'IfcRelAssociatesApproval is a relationship objectified relationship that associates project approval or project status information with one or many IFC objects and their product information (specifically only with instances for the decomposition hierarchy). This is a non-directional 1:M relationship. 
' 
Public Class IfcRelAssociatesApproval
    Inherits IfcRelAssociates

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssociatesApproval)
        SetTable(table)
    End Sub


	
	'
	'RelatingApproval (from IfcRelAssociatesApproval)
	'
    Public Property RelatingApproval As IfcApproval
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssociatesApproval.RelatingApproval)), IfcApproval)
        End Get
        Set(ByVal Wrapper_ As IfcApproval)
            SetReferencedRow(RelationshipKeys._IfcRelAssociatesApproval.RelatingApproval, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssociatesClassification ***
'Ifc2x3 Entity Definition:
'IfcRelAssociatesClassification associates external classification information to one or many IFC objects and its or their product information (specifically only with instances for the decomposition hierarchy). The association is always performed by an IfcClassification or IfcClassificationReference objectified relationship with the description of the classification (e.g. OmniClass or Uniclass) or the actual class with class code and name. This is a non-directional 1:M relationship. 
' 
Public Class IfcRelAssociatesClassification
    Inherits IfcRelAssociates

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssociatesClassification)
        SetTable(table)
    End Sub


	'
	'RelatingClassification (from IfcRelAssociatesClassification)
	'
    Public Property RelatingClassification As Ifc2x3Base
        Get
            ' Typed as Ifc2x3Base with no cast, so the getter returns whatever wrapper the row
            ' yields and the setter accepts any wrapper. Callers test the type themselves.
            Return Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssociatesClassification.RelatingClassification))
        End Get
        Set(ByVal Wrapper_ As Ifc2x3Base)
            SetReferencedRow(RelationshipKeys._IfcRelAssociatesClassification.RelatingClassification, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssociatesConstraint ***
'Ifc2x3 Entity Definition:
'IfcRelAssociatesConstraint is a resource objectified relationship that associates constraints to one or many IFC objects and its or their product information (specifically only with instances for the decomposition hierarchy). This is a non-directional 1:M relationship. 
' 
Public Class IfcRelAssociatesConstraint
    Inherits IfcRelAssociates

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssociatesConstraint)
        SetTable(table)
    End Sub


	'
	'Intent (from IfcRelAssociatesConstraint)
	'
    Public Property Intent As String
        Get
            Return GetStringValue(RelationshipKeys._IfcRelAssociatesConstraint.Intent)
        End Get
        Set(ByVal value__ As String)
            SetStringValueIfChanged(RelationshipKeys._IfcRelAssociatesConstraint.Intent, value__)
        End Set
    End Property
	'
	'RelatingConstraint (from IfcRelAssociatesConstraint)
	'
    Public Property RelatingConstraint As IfcConstraint
        Get
            ' TryCast gives Nothing rather than an exception when the referenced row is not an
            ' IfcConstraint.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssociatesConstraint.RelatingConstraint)), IfcConstraint)
        End Get
        Set(ByVal Wrapper_ As IfcConstraint)
            SetReferencedRow(RelationshipKeys._IfcRelAssociatesConstraint.RelatingConstraint, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssociatesDocument ***
'Ifc2x3 Entity Definition:
'IfcRelAssociatesDocument is a resource objectified relationship that associates external document information to one or many IFC objects and its or their product information (specifically only with instances for the decomposition hierarchy). In addition by version 1.5 to external information from files the relationship has been extended to allow exchange of information of type IfcDocumentInformation. This is a non-directional 1:M relationship. 
' 
Public Class IfcRelAssociatesDocument
    Inherits IfcRelAssociates

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssociatesDocument)
        SetTable(table)
    End Sub


	'
	'RelatingDocument (from IfcRelAssociatesDocument)
	'
    Public Property RelatingDocument As Ifc2x3Base
        Get
            ' Typed as Ifc2x3Base with no cast, so any wrapper is returned or accepted. Callers
            ' test the type themselves.
            Return Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssociatesDocument.RelatingDocument))
        End Get
        Set(ByVal Wrapper_ As Ifc2x3Base)
            SetReferencedRow(RelationshipKeys._IfcRelAssociatesDocument.RelatingDocument, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssignsToActor ***
'Ifc2x3 Entity Definition:
'IfcRelAssignsToActor defines a relationship between an object and its associated actor (person, organization, or person within the organization). It is used when department, owner, user, designer, manager, and contractor information is assigned to an object. This is an assignment relationship. 
'Formal Propositions:
'	WR1	OneActor	:	The participating objects can only be related to one actor at each instance.
' 
Public Class IfcRelAssignsToActor
    Inherits IfcRelAssigns

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Lets a subclass reach the base through MyBase.New(True) without binding a table, so the
    ''' subclass's SetTable decides which table is used.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssignsToActor)
        SetTable(table)
    End Sub


	'
	'RelatingActor (from IfcRelAssignsToActor)
	'
    Public Property RelatingActor As IfcActor
        Get
            ' TryCast gives Nothing rather than an exception when the referenced row is not an
            ' IfcActor.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssignsToActor.RelatingActor)), IfcActor)
        End Get
        Set(ByVal Wrapper_ As IfcActor)
            SetReferencedRow(RelationshipKeys._IfcRelAssignsToActor.RelatingActor, Wrapper_.Row)
        End Set
    End Property
	'
	'ActingRole (from IfcRelAssignsToActor)
	'
    Public Property ActingRole As IfcActorRole
        Get
            ' ActingRole is a separate reference from RelatingActor, read and written on its own.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssignsToActor.ActingRole)), IfcActorRole)
        End Get
        Set(ByVal Wrapper_ As IfcActorRole)
            ' Wrapper_.Row is read without a check, so Nothing cannot be passed to clear the role.
            SetReferencedRow(RelationshipKeys._IfcRelAssignsToActor.ActingRole, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssignsToControl ***
'Ifc2x3 Entity Definition:
'This object assigns IfcObjects to a particular product.
' 
Public Class IfcRelAssignsToControl
    Inherits IfcRelAssigns

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' IfcRelAssignsTasks and IfcRelAssignsToProjectOrder reach this overload through
    ''' MyBase.New(True). That way each binds its own table rather than the IfcRelAssignsToControl
    ''' one.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssignsToControl)
        SetTable(table)
    End Sub


	'
	'RelatingControl (from IfcRelAssignsToControl)
	'
    Public Property RelatingControl As IfcControl
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssignsToControl.RelatingControl)), IfcControl)
        End Get
        Set(ByVal Wrapper_ As IfcControl)
            SetReferencedRow(RelationshipKeys._IfcRelAssignsToControl.RelatingControl, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssignsTasks ***
'Ifc2x3 Entity Definition:
'This object assigns Tasks to a particular product (this may include bags or groups of objects).
' 
Public Class IfcRelAssignsTasks
    Inherits IfcRelAssignsToControl

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        ' MyBase.New(True) resolves to the protected overload of IfcRelAssignsToControl, so only
        ' the SetTable below binds a table.
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssignsTasks)
        SetTable(table)
    End Sub


	'
	'TimeForTask (from IfcRelAssignsTasks)
	'
    Public Property TimeForTask As IfcScheduleTimeControl
        Get
            ' TryCast gives Nothing rather than an exception when the referenced row is not an
            ' IfcScheduleTimeControl.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssignsTasks.TimeForTask)), IfcScheduleTimeControl)
        End Get
        Set(ByVal Wrapper_ As IfcScheduleTimeControl)
            SetReferencedRow(RelationshipKeys._IfcRelAssignsTasks.TimeForTask, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssignsToGroup ***
'Ifc2x3 Entity Definition:
'IfcRelAssignsToGroup defines a relationship between a group and its members. A group is a logical construction. It assigns to the group all those objects that are grouped together for common identification. It is an assignment relationship. 
'Formal Propositions:
'	WR1	DifferentGroup	:	A group cannot be assigned to itself.
' 
Public Class IfcRelAssignsToGroup
    Inherits IfcRelAssigns

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssignsToGroup)
        SetTable(table)
    End Sub


	'
	'RelatingGroup (from IfcRelAssignsToGroup)
	'
    Public Property RelatingGroup As IfcGroup
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssignsToGroup.RelatingGroup)), IfcGroup)
        End Get
        Set(ByVal Wrapper_ As IfcGroup)
            SetReferencedRow(RelationshipKeys._IfcRelAssignsToGroup.RelatingGroup, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssignsToProcess ***
'Ifc2x3 Entity Definition:
'IfcRelAssignsToProcess defines a relationship between a process and a product that is involved in that process. This may be used (1) to relate a process to products that are the subject of a process, or (2) to relate a process to products that are consumed (resources), produced or used by that process. See also <A HREF="https://technical.buildingsmart.org/documents/8139/6071/Computing+Calendar+Times+for+Construction+Processes.html">Computing Calendar Times for Construction Processes</A>. If the direction of the relationship is to go from the process to the products, then it is an assignment relationship; if the direction is to go from the products to the process, then it is an association relationship. 
'Formal Propositions:
'	WR1	DifferentProcess	:	A process cannot be assigned to itself.
' 
Public Class IfcRelAssignsToProcess
    Inherits IfcRelAssigns

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssignsToProcess)
        SetTable(table)
    End Sub


	'
	'RelatingProcess (from IfcRelAssignsToProcess)
	'
    Public Property RelatingProcess As IfcProcess
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssignsToProcess.RelatingProcess)), IfcProcess)
        End Get
        Set(ByVal Wrapper_ As IfcProcess)
            SetReferencedRow(RelationshipKeys._IfcRelAssignsToProcess.RelatingProcess, Wrapper_.Row)
        End Set
    End Property
	'
	'QuantityInProcess (from IfcRelAssignsToProcess)
	'
    Public Property QuantityInProcess As IfcMeasureWithUnit
        Get
            ' QuantityInProcess is a separate reference from RelatingProcess, read and written on
            ' its own.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssignsToProcess.QuantityInProcess)), IfcMeasureWithUnit)
        End Get
        Set(ByVal Wrapper_ As IfcMeasureWithUnit)
            SetReferencedRow(RelationshipKeys._IfcRelAssignsToProcess.QuantityInProcess, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssignsToProduct ***
'Ifc2x3 Entity Definition:
'IfcRelAssignsToProduct defines a relationship between a product and objects that participate in the product. This may be used (1) to relate a resource to a product that is being produced, or (2) to relate products to products that are supplemental. If the direction of the relationship is to go from the product, then it is an assignment relationship; if the direction is to go from the product to the object, then it is an association relationship. 
'Formal Propositions:
'	WR1	DifferentProduct	:	A product cannnot be assigned to itself.
' 
Public Class IfcRelAssignsToProduct
    Inherits IfcRelAssigns

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssignsToProduct)
        SetTable(table)
    End Sub


	'
	'RelatingProduct (from IfcRelAssignsToProduct)
	'
    Public Property RelatingProduct As IfcProduct
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssignsToProduct.RelatingProduct)), IfcProduct)
        End Get
        Set(ByVal Wrapper_ As IfcProduct)
            SetReferencedRow(RelationshipKeys._IfcRelAssignsToProduct.RelatingProduct, Wrapper_.Row)
        End Set
    End Property


End Class

' 
'*** IfcRelAssignsToProjectOrder ***
'Ifc2x3 Entity Definition:
'This object assigns IfcProjectOrder objects (or controls) to a product.
' 
Public Class IfcRelAssignsToProjectOrder
    Inherits IfcRelAssignsToControl

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	''' <summary>
	''' This class adds no property of its own. The project order is read and written through the
	''' inherited RelatingControl, which is typed as IfcControl.
	''' </summary>
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssignsToProjectOrder)
        SetTable(table)
    End Sub


End Class

' 
'*** IfcRelAssignsToResource ***
'Ifc2x3 Entity Definition:
'IfcRelAssignsToResource defines a relationship between a resource and object that uses that resource or is nested within that resource. This may be used (1) to relate a product to a resource used in producing that product (i.e., consumed), or (2) to nest an object within the resource. If the direction of the relationship is to go from the resource to the product, then it is an assignment relationship; if the direction is to go from the product to the resource, then it is an association relationship. 
'Formal Propositions:
'	WR1	DifferentResource	:	A resource cannnot be assigned to itself.
' 
Public Class IfcRelAssignsToResource
    Inherits IfcRelAssigns

    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
	
	Sub New(ByVal model As DataModel.Model)
        MyBase.New(True)
        Dim table As DataModel.Table
		table = model.Tables(RelationshipKeys.IfcRelAssignsToResource)
        SetTable(table)
    End Sub


	'
	'RelatingResource (from IfcRelAssignsToResource)
	'
    Public Property RelatingResource As IfcResource
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(RelationshipKeys._IfcRelAssignsToResource.RelatingResource)), IfcResource)
        End Get
        Set(ByVal Wrapper_ As IfcResource)
            SetReferencedRow(RelationshipKeys._IfcRelAssignsToResource.RelatingResource, Wrapper_.Row)
        End Set
    End Property


End Class
End Namespace
