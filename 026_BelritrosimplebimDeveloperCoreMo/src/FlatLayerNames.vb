' Missing from the first commit: the names the IFC2x3 layers read and no file declares. Names handed
' to GetEntityIdentityKey/GetInheritanceHierarchyKey are bare IFC2x3 entity names, attribute names
' bare attribute names; column and identity keys of an IFC2x3 attribute follow part 012/013's form
' "IFC2X3:<Entity>.<Attribute>"; keys with no entity behind them hold their own name; tokens compared
' with upper-cased values are upper case.
Friend Module FlatLayerNames
    Public Const CStrModelEntity As String = "IfcRoot"
    Public Const constIfcRoot As String = "IfcRoot"
    Public Const constIfcSpace As String = "IfcSpace"
    Public Const constIfcElement As String = "IfcElement"
    Public Const constIfcElementEntityType As String = "IfcElementType"
    Public Const constIfcBuildingTypeName As String = "IfcBuildingElementType"
    Public Const constAttributeNameGlobalId As String = "GlobalId"
    Public Const constAttributeNameName As String = "Name"
    Public Const constAttributeNameLongName As String = "LongName"
    Public Const constAttributeNameTag As String = "Tag"
    Public Const constAttributeNameIdentification As String = "Identification"
    Public Const constAttributeNameGCIdsFull As String = "GCIdsFull"
    Public Const constNamePredefinedType As String = "PredefinedType"
    Public Const constTokenHole As String = "HOLE"
    Public Const constTokenOpening As String = "OPENING"
    Public Const constUOTypeIdentityPrefix As String = "constUOTypeIdentityPrefix"
    Public Const CONST_CLASS_SPACES As String = "CONST_CLASS_SPACES"
    Public Const CONST_PREDEFINEDTYPE As String = "CONST_PREDEFINEDTYPE"
    Public Const CONST_ANNOTATIONOCCURRENCE As String = "IfcAnnotation"
    Public Const CONST_SPACEHEELTYPE As String = "CONST_SPACEHEELTYPE"
    Public Const CONST_INSTANCEATTRIBUTES As String = "CONST_INSTANCEATTRIBUTES"
    Public Const CONST_SPACEREFERENCES As String = "CONST_SPACEREFERENCES"
    Public Const CONST_POSSESSEDT As String = "CONST_POSSESSEDT"
    Public Const CONST_PROPERTYVALUE As String = "CONST_PROPERTYVALUE"
    Public Const CONST_PROPERTYNAME As String = "CONST_PROPERTYNAME"
    Public Const CONST_POSSESSIONPLACEHIERENTITY As String = "CONST_POSSESSIONPLACEHIERENTITY"
    Public Const CONST_POSSESSIONPLACEHIERNAME As String = "CONST_POSSESSIONPLACEHIERNAME"
    Public Const CONST_PROPDEF As String = "CONST_PROPDEF"
    Public Const CONST_PROCAPPCAT As String = "CONST_PROCAPPCAT"
    Public Const CONST_VARIESOVERT As String = "CONST_VARIESOVERT"
    Public Const CONST_LONELY_NOPROPNAME As String = "No property name"
    Public Const CONST_NAME As String = "Name"
    Public Const CONST_ATTRIBUTENAME As String = "AttributeName"
    Public Const CONST_TYPINGERR As String = "Typing error"
    Public Const CONST_POSSESSIONPLACE As String = "CONST_POSSESSIONPLACE"
End Module

Friend NotInheritable Class constUODataSourceIdentity
    Public Const Name As String = "constUODataSourceIdentity"
End Class

Friend NotInheritable Class FlatDataScope
    Public Const classProperty As String = "classProperty"
    Public Const classAttribute As String = "classAttribute"
    Public Const unitDiscipline As String = "unitDiscipline"
End Class

Friend NotInheritable Class IFCEntities
    Public Const IfcProject As String = "IfcProject"
    Public Const IfcSIUnit As String = "IfcSIUnit"
    Public Const IfcConversionBasedUnit As String = "IfcConversionBasedUnit"
End Class

Friend NotInheritable Class Reporting
    Friend NotInheritable Class ReportingConstants
        Public Const STATE_ENABLED As String = "Enabled"
        Public Const STATE_DISABLED As String = "Disabled"
    End Class
End Class

Friend NotInheritable Class TableNames
    Public Const IfcLocalPlacement As String = "IFC2X3:IfcLocalPlacement"
End Class

Friend NotInheritable Class AttributeNames
    Public Const Representation As String = "IFC2X3:IfcProduct.Representation"
End Class

Friend NotInheritable Class AttributeIdentifiers
    Friend NotInheritable Class IfcAddress
        Public Const AddressLines As String = "IFC2X3:IfcAddress.AddressLines"
        Public Const Country As String = "IFC2X3:IfcAddress.Country"
        Public Const PostalCode As String = "IFC2X3:IfcAddress.PostalCode"
        Public Const Town As String = "IFC2X3:IfcAddress.Town"
    End Class
    Friend NotInheritable Class IfcObject
        Public Const IsDefinedBy As String = "IFC2X3:IfcObject.IsDefinedBy"
    End Class
    Friend NotInheritable Class IfcObjectDefinition
        Public Const IsDefinedBy As String = "IFC2X3:IfcObjectDefinition.IsDefinedBy"
    End Class
    Friend NotInheritable Class IfcOrganization
        Public Const Name As String = "Name"
    End Class
    Friend NotInheritable Class IfcOwnerHistory
        Public Const OwningUser As String = "IFC2X3:IfcOwnerHistory.OwningUser"
    End Class
    Friend NotInheritable Class IfcPerson
        Public Const Id As String = "Id"
    End Class
    Friend NotInheritable Class IfcPersonAndOrganization
        Public Const TheOrganization As String = "IFC2X3:IfcPersonAndOrganization.TheOrganization"
        Public Const ThePerson As String = "IFC2X3:IfcPersonAndOrganization.ThePerson"
    End Class
    Friend NotInheritable Class IfcSpatialElement
        Public Const OwnerHistory As String = "IFC2X3:IfcRoot.OwnerHistory"
    End Class
End Class

Friend NotInheritable Class PredefinedTypeIdentifiers
    Friend NotInheritable Class IfcLocalAddress
        Public Const AddressPostalCode As String = "IFC2X3:IfcPostalAddress.PostalCode"
    End Class
    Friend NotInheritable Class IfcOwnerHistory
        Public Const OwningUser As String = "IFC2X3:IfcOwnerHistory.OwningUser"
    End Class
    Friend NotInheritable Class IfcPostalAddress
        Public Const AddressLines As String = "IFC2X3:IfcPostalAddress.AddressLines"
        Public Const AddressPostalCode As String = "IFC2X3:IfcPostalAddress.PostalCode"
    End Class
End Class
