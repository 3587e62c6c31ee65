Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Xml

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
 System.Serializable(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class RequireObjects

		Private targetKeyOrNameField As String

		Private groupCategoryKeyOrNameField As String

		Private targetTypeField As RequireObjectsTargetType

		Private requireTypeField As RequireObjectsRequireType

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property TargetKeyOrName As String
			Get
				Return Me.targetKeyOrNameField
			End Get
			Set(value As String)
				Me.targetKeyOrNameField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property GroupCategoryKeyOrName As String
			Get
				Return Me.groupCategoryKeyOrNameField
			End Get
			Set(value As String)
				Me.groupCategoryKeyOrNameField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValueAttribute(RequireObjectsTargetType.FirstFoundNamedObject)>
		Public Property TargetType As RequireObjectsTargetType
			Get
				Return Me.targetTypeField
			End Get
			Set(value As RequireObjectsTargetType)
				Me.targetTypeField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValueAttribute(RequireObjectsRequireType.MustExist)>
		Public Property RequireType As RequireObjectsRequireType
			Get
				Return Me.requireTypeField
			End Get
			Set(value As RequireObjectsRequireType)
				Me.requireTypeField = value
			End Set
		End Property
	End Class

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
 System.Serializable(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class RequireProperty

		Private targetKeyOrNameField As String

		Private groupCategoryKeyOrNameField As String

		Private targetTypeField As RequirePropertyTargetType

		Private propertyKeyOrNameField As String

		Private requireTypeField As RequirePropertyRequireType

		Public Sub New()
			MyBase.New()
			Me.targetTypeField = RequirePropertyTargetType.Auto
			Me.requireTypeField = RequirePropertyRequireType.MustHaveValue
		End Sub

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property TargetKeyOrName As String
			Get
				Return Me.targetKeyOrNameField
			End Get
			Set(value As String)
				Me.targetKeyOrNameField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property GroupCategoryKeyOrName As String
			Get
				Return Me.groupCategoryKeyOrNameField
			End Get
			Set(value As String)
				Me.groupCategoryKeyOrNameField = value
			End Set
		End Property

		'''<remarks/>
		<System.ComponentModel.DefaultValueAttribute(RequirePropertyTargetType.Auto),
					System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property TargetType As RequirePropertyTargetType
			Get
				Return Me.targetTypeField
			End Get
			Set(value As RequirePropertyTargetType)
				Me.targetTypeField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property PropertyKeyOrName As String
			Get
				Return Me.propertyKeyOrNameField
			End Get
			Set(value As String)
				Me.propertyKeyOrNameField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValueAttribute(RequirePropertyRequireType.MustHaveValue)>
		Public Property RequireType As RequirePropertyRequireType
			Get
				Return Me.requireTypeField
			End Get
			Set(value As RequirePropertyRequireType)
				Me.requireTypeField = value
			End Set
		End Property
	End Class

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
 System.Serializable(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class RequireStringPropertyValues

		Private itemField As StringValues

		Private targetKeyOrNameField As String

		Private groupCategoryKeyOrNameField As String

		Private targetTypeField As RequireStringPropertyValuesTargetType

		Private propertyKeyOrNameField As String

		Private allowEmptyValuesField As Boolean

		Private caseSensitiveField As Boolean

		Private operatorField As StringRequirement

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("StringValues")>
		Public Property Item As StringValues
			Get
				Return Me.itemField
			End Get
			Set(value As StringValues)
				Me.itemField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property TargetKeyOrName As String
			Get
				Return Me.targetKeyOrNameField
			End Get
			Set(value As String)
				Me.targetKeyOrNameField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property GroupCategoryKeyOrName As String
			Get
				Return Me.groupCategoryKeyOrNameField
			End Get
			Set(value As String)
				Me.groupCategoryKeyOrNameField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute(), System.ComponentModel.DefaultValueAttribute(RequireStringPropertyValuesTargetType.FirstFoundNamedObject)>
		Public Property TargetType As RequireStringPropertyValuesTargetType
			Get
				Return Me.targetTypeField
			End Get
			Set(value As RequireStringPropertyValuesTargetType)
				Me.targetTypeField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property PropertyKeyOrName As String
			Get
				Return Me.propertyKeyOrNameField
			End Get
			Set(value As String)
				Me.propertyKeyOrNameField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property AllowEmptyValues As Boolean
			Get
				Return Me.allowEmptyValuesField
			End Get
			Set(value As Boolean)
				Me.allowEmptyValuesField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property CaseSensitive As Boolean
			Get
				Return Me.caseSensitiveField
			End Get
			Set(value As Boolean)
				Me.caseSensitiveField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property [Operator] As StringRequirement
			Get
				Return Me.operatorField
			End Get
			Set(value As StringRequirement)
				Me.operatorField = value
			End Set
		End Property
	End Class

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
 System.Serializable(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class SetGroupPropertyValue
		Inherits SetPropertyValueType

		Private groupIdentityField As GroupIdentity

		Private propertyValueField As PropertyValue

		'''<remarks/>
		Public Property GroupIdentity As GroupIdentity
			Get
				Return Me.groupIdentityField
			End Get
			Set(value As GroupIdentity)
				Me.groupIdentityField = value
			End Set
		End Property

		'''<remarks/>
		Public Property PropertyValue As PropertyValue
			Get
				Return Me.propertyValueField
			End Get
			Set(value As PropertyValue)
				Me.propertyValueField = value
			End Set
		End Property
	End Class

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
 System.Serializable(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class PropertyValue

		Private itemField As Object

		Private itemElementNameField As ItemChoiceType

		'''<remarks/>
		<System.Xml.Serialization.XmlElementAttribute("ExpressionVal", GetType(String)),
 System.Xml.Serialization.XmlElementAttribute("BoolVal", GetType(Boolean)),
 System.Xml.Serialization.XmlElementAttribute("DVal", GetType(Date), DataType:="date"),
 System.Xml.Serialization.XmlElementAttribute("DblVal", GetType(Double)),
 System.Xml.Serialization.XmlElementAttribute("DTVal", GetType(Date)),
 System.Xml.Serialization.XmlElementAttribute("IntVal", GetType(Integer)),
 System.Xml.Serialization.XmlElementAttribute("ItemExpressionVal", GetType(ItemExpressionVal)),
 System.Xml.Serialization.XmlElementAttribute("StrVal", GetType(String)),
 System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
		Public Property Item As Object
			Get
				Return Me.itemField
			End Get
			Set(value As Object)
				Me.itemField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlIgnoreAttribute()>
		Public Property ItemElementName As ItemChoiceType
			Get
				Return Me.itemElementNameField
			End Get
			Set(value As ItemChoiceType)
				Me.itemElementNameField = value
			End Set
		End Property
	End Class

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
 System.Serializable(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class ItemExpressionVal

		Private operationField As ItemExpressionValOperation

		Private expressionField As String

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property Operation As ItemExpressionValOperation
			Get
				Return Me.operationField
			End Get
			Set(value As ItemExpressionValOperation)
				Me.operationField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property Expression As String
			Get
				Return Me.expressionField
			End Get
			Set(value As String)
				Me.expressionField = value
			End Set
		End Property
	End Class

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
 System.Serializable(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class SetObjectPropertyValue
		Inherits SetPropertyValueType

		Private objectQueryItemsField As ObjectQueryItems

		Private propertyValueField As PropertyValue

		'''<remarks/>
		Public Property ObjectQueryItems As ObjectQueryItems
			Get
				Return Me.objectQueryItemsField
			End Get
			Set(value As ObjectQueryItems)
				Me.objectQueryItemsField = value
			End Set
		End Property

		'''<remarks/>
		Public Property PropertyValue As PropertyValue
			Get
				Return Me.propertyValueField
			End Get
			Set(value As PropertyValue)
				Me.propertyValueField = value
			End Set
		End Property
	End Class

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
 System.Serializable(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class SetOrRemoveMetadata

		Private metadataField() As MetadataItem

		Private targetField As SetOrRemoveMetadataTarget

		Private actionField As SetOrRemoveMetadataAction

		Private keyOrNameField As String

		'''<remarks/>
		<System.Xml.Serialization.XmlArrayItemAttribute("MetadataItem", IsNullable:=False)>
		Public Property Metadata As MetadataItem()
			Get
				Return Me.metadataField
			End Get
			Set(value As MetadataItem())
				Me.metadataField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property Target As SetOrRemoveMetadataTarget
			Get
				Return Me.targetField
			End Get
			Set(value As SetOrRemoveMetadataTarget)
				Me.targetField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property Action As SetOrRemoveMetadataAction
			Get
				Return Me.actionField
			End Get
			Set(value As SetOrRemoveMetadataAction)
				Me.actionField = value
			End Set
		End Property

		'''<remarks/>
		<System.Xml.Serialization.XmlAttributeAttribute()>
		Public Property KeyOrName As String
			Get
				Return Me.keyOrNameField
			End Get
			Set(value As String)
				Me.keyOrNameField = value
			End Set
		End Property
	End Class

	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
	 System.Serializable(),
	 System.ComponentModel.DesignerCategoryAttribute("code"),
	 System.Diagnostics.DebuggerStepThroughAttribute(),
	 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
	 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
	Public Class TemplateItemFilter

		Private objectQueryItemsField As ObjectQueryItems

		Private templateItemsField As TemplateItems

		'''<remarks/>
		Public Property ObjectQueryItems As ObjectQueryItems
			Get
				Return Me.objectQueryItemsField
			End Get
			Set(value As ObjectQueryItems)
				Me.objectQueryItemsField = value
			End Set
		End Property

		'''<remarks/>
		Public Property TemplateItems As TemplateItems
			Get
				Return Me.templateItemsField
			End Get
			Set(value As TemplateItems)
				Me.templateItemsField = value
			End Set
		End Property
	End Class
End Namespace
