' Missing from the first commit: the names the IFC4 layer pieces read and no file declares. Table,
' column and identity keys of IFC4 entities follow part 013's forms ("IFC4:<Entity>" and
' "IFC4:<DeclaringEntity>.<Attribute>"); names handed to GetInheritanceHierarchyKey are bare entity
' names; keys with no entity behind them (metadata items, DC identities and classifications) hold
' their own name; messages are plain wording made from their name.
Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    ''' <summary>
    ''' Members of a VB module are reachable without qualification from any file that imports this
    ''' namespace. Most of these keys hold their own name as their value, so a lookup matches only
    ''' stored data written with exactly that text.
    ''' </summary>
    Friend Module FlatLayerNames
        Public Const PredefinedKey As String = "PredefinedKey"
        Public Const CoordinateIndexKey As String = "CoordinateIndexKey"
        ''' <summary>
        ''' These two hold bare entity names without the "IFC4:" prefix, so
        ''' IfcConstants.IfcBuildingStorey ("IFC4:IfcBuildingStorey") is a different key and the two
        ''' cannot be swapped in a table lookup.
        ''' </summary>
        Public Const strIfcBuildingStoreyKey As String = "IfcBuildingStorey"
        Public Const strIfcSpaceKey As String = "IfcSpace"
        Public Const strGroupRoleColumnName As String = "GroupRole"
        Public Const strJumpEntityName As String = "strJumpEntityName"
        Public Const strJumpAttributeName As String = "strJumpAttributeName"
        Public Const strStoreyJumpEntityName As String = "strStoreyJumpEntityName"
        Public Const strStoreyJumpAttributeName As String = "strStoreyJumpAttributeName"
        Public Const strSpringBoardForeignKeyAttribute As String = "strSpringBoardForeignKeyAttribute"
        Public Const strSpringBoardForeignKeyName As String = "strSpringBoardForeignKeyName"
        ''' <summary>
        ''' The text "Unknown" is the value itself, not a key name, so comparisons against it are
        ''' case-sensitive string matches.
        ''' </summary>
        Public Const strUnknownCode As String = "Unknown"
        Public Const strIDAggPsh As String = "strIDAggPsh"
        Public Const strNMIdntty As String = "strNMIdntty"
        Public Const strJumpFromColumnKey As String = "strJumpFromColumnKey"
        Public Const strJumpToColumnKey As String = "strJumpToColumnKey"
        Public Const CoreContext_idAttr As String = "CoreContext_idAttr"
        Public Const CoreContext_approxLoc As String = "CoreContext_approxLoc"
        Public Const CoreContext_approxLat_truncFirst As String = "CoreContext_approxLat_truncFirst"
        Public Const CoreContext_approxLng As String = "CoreContext_approxLng"
        Public Const CoreContext_approxLng_truncFirst As String = "CoreContext_approxLng_truncFirst"
        Public Const CoreContext_approxLatLngRad As String = "CoreContext_approxLatLngRad"
        Public Const CoreContext_FacewrapType As String = "CoreContext_FacewrapType"
        Public Const CoreContext_IfcExteriorOrInteriorSpace_approxLatLng_identFirst As String = "CoreContext_IfcExteriorOrInteriorSpace_approxLatLng_identFirst"
        Public Const CoreContext_IfcBuildingStorey_approxLat_truncFirst As String = "CoreContext_IfcBuildingStorey_approxLat_truncFirst"
        Public Const ColumnClassification_ConfigurationTableRowIdentifier As String = "ColumnClassification_ConfigurationTableRowIdentifier"
        Public Const ColumnClassification_ConfigurationTableRowParameter As String = "ColumnClassification_ConfigurationTableRowParameter"
        ''' <summary>
        ''' Unlike its neighbours, this value is spaced words that differ from the constant's name,
        ''' so code must read the constant and not build the text from the name.
        ''' </summary>
        Public Const CoreKuststykkeTypeLeer As String = "Kuststykke type leer"
        ''' <summary>
        ''' A String.Format template with one placeholder:
        ''' String.Format(LocIfcFlatLayerIsNotSuitable, "G1") gives "Group G1 is not suitable for
        ''' the IFC flat layer."; passing no argument throws FormatException.
        ''' </summary>
        Public Const LocIfcFlatLayerIsNotSuitable As String = "Group {0} is not suitable for the IFC flat layer."
        ''' <summary>
        ''' Two placeholders, filled in order: String.Format(..., "A", "B") gives "Cannot determine
        ''' the skirting type of A in B."
        ''' </summary>
        Public Const LocIfcFlatLayerCannotDetermineSkirtingType As String = "Cannot determine the skirting type of {0} in {1}."
    End Module

    ''' <summary>
    ''' Every value here is an entity table key with the "IFC4:" prefix.
    ''' </summary>
    Friend NotInheritable Class KeyTable
        Public Const IfcProductRepresentation As String = "IFC4:IfcProductRepresentation"
        Public Const IfcRelNests As String = "IFC4:IfcRelNests"
        Public Const IfcZoneDimensions As String = "IFC4:IfcZoneDimensions"
        Public Const IfcRelAssociatesMaterial As String = "IFC4:IfcRelAssociatesMaterial"
        Public Const IfcRelAssignsToGroup As String = "IFC4:IfcRelAssignsToGroup"
        Public Const IfcRelFlowControlElements As String = "IFC4:IfcRelFlowControlElements"
    End Class

    ''' <summary>
    ''' The first two values are attribute keys in "IFC4:&lt;Entity&gt;.&lt;Attribute&gt;" form; the
    ''' rest are plain names, and each _ProductToServiceRelation key is its base name plus that
    ''' suffix, e.g. "Height" becomes "Height_ProductToServiceRelation".
    ''' </summary>
    Friend NotInheritable Class KeyColumn
        Public Const ObjectType As String = "IFC4:IfcObject.ObjectType"
        Public Const ServiceToBuildingObject As String = "IFC4:IfcRelServicesBuildings.RelatedBuildings"
        Public Const Perimeter As String = "Perimeter"
        Public Const Perimeter_ProductToServiceRelation As String = "Perimeter_ProductToServiceRelation"
        Public Const GrossArea As String = "GrossArea"
        Public Const GrossArea_ProductToServiceRelation As String = "GrossArea_ProductToServiceRelation"
        Public Const NetArea As String = "NetArea"
        Public Const NetArea_ProductToServiceRelation As String = "NetArea_ProductToServiceRelation"
        Public Const Height As String = "Height"
        Public Const Height_ProductToServiceRelation As String = "Height_ProductToServiceRelation"
    End Class

    ''' <summary>
    ''' KeyClassification.simplebimServiceType and KeyIdentity.simplebimServiceType hold the same
    ''' text, so a key written through one compares equal to the other.
    ''' </summary>
    Friend NotInheritable Class KeyClassification
        Public Const IfcTypeObject As String = "IfcTypeObject"
        Public Const IfcServices As String = "IfcServices"
        Public Const IfcRelServicesBuildings As String = "IfcRelServicesBuildings"
        Public Const simplebimServiceType As String = "simplebimServiceType"
        Public Const simplebimFlatUnitType As String = "simplebimFlatUnitType"
        Public Const IfcFlatUnit As String = "IfcFlatUnit"
    End Class

    Friend NotInheritable Class KeyIdentity
        Public Const simplebimServiceType As String = "simplebimServiceType"
    End Class

    Friend NotInheritable Class GroupCategoryMetadata
        Public Const ClassificationKey As String = "ClassificationKey"
    End Class

    Friend NotInheritable Class ClassificationGroup
        Public Const Group As String = "Group"
    End Class

    Friend NotInheritable Class ClassificationCategory
        Public Const Category As String = "Category"
    End Class

    Friend NotInheritable Class GeneralStrings
        Public Const Kuststab As String = "Kuststab"
        Public Const distinctMetadataProperty As String = "distinctMetadataProperty"
        Public Const mappedToMetadataProperty As String = "mappedToMetadataProperty"
    End Class

    Friend NotInheritable Class IfcConstants
        Public Const ContainedInStructure As String = "IFC4:IfcElement.ContainedInStructure"
        Public Const IfcBuildingStorey As String = "IFC4:IfcBuildingStorey"
    End Class

    Friend NotInheritable Class IfcTableName
        Public Const IfcRelVoidsElement As String = "IFC4:IfcRelVoidsElement"
    End Class

    Friend NotInheritable Class ModuleMessages
        Public Const UnitTypeUnresolved As String = "The unit type {0} is already resolved."
    End Class

    Friend NotInheritable Class DCNames
        ''' <summary>
        ''' "Units" is a table name, not an "IFC4:" key, so it matches only a table stored under
        ''' that plain name.
        ''' </summary>
        Public Const UnitTableName As String = "Units"
    End Class

    Friend NotInheritable Class BelriTroNames
        Public Const ClassificationIfcConcreteCodeClass As String = "IfcConcreteCodeClass"
    End Class

    ''' <summary>
    ''' The nested class makes the access path TableIdentity.IfcWall.Key, which gives the prefixed
    ''' table key "IFC4:IfcWall".
    ''' </summary>
    Friend NotInheritable Class TableIdentity
        Friend NotInheritable Class IfcWall
            Public Const Key As String = "IFC4:IfcWall"
        End Class
    End Class

    ''' <summary>
    ''' TableClassification.R_Referencesystem.Key and TableClass.R_Referencesystem hold the same
    ''' text, so either can be used where that classification key is compared.
    ''' </summary>
    Friend NotInheritable Class TableClassification
        Friend NotInheritable Class R_Referencesystem
            Public Const Key As String = "R_Referencesystem"
        End Class
    End Class

    Friend NotInheritable Class TableClass
        Public Const R_Referencesystem As String = "R_Referencesystem"
    End Class

    Friend NotInheritable Class ClassificationIdentity
        Public Const UsedIn As String = "UsedIn"
    End Class

    Friend NotInheritable Class RelationshipIdentity
        Friend NotInheritable Class Aggregates
            ''' <summary>
            ''' The key is in attribute form, with IfcObjectDefinition as the declaring entity of
            ''' IsDecomposedBy.
            ''' </summary>
            Public Const Key As String = "IFC4:IfcObjectDefinition.IsDecomposedBy"
        End Class
    End Class

    ''' <summary>Progress texts IFCBasicObjectColorsLayer reports.</summary>
    Friend NotInheritable Class ProgressInfo
        ''' <summary>The name of the method that reads it.</summary>
        Public Shared ReadOnly Property FromCurrentMethod As String
            <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
            Get
                ' StackFrame(1) skips the getter's own frame and takes the method one level up, so
                ' the returned name is the caller's. NoInlining keeps the getter as a separate
                ' frame; if the getter were inlined, index 1 would point at the caller's caller.
                Return New System.Diagnostics.StackFrame(1).GetMethod().Name
            End Get
        End Property
    End Class

    Partial Public NotInheritable Class IFCFlatLayer
        ' Read by IFCFlatLayer.MaterialLists.vb before it adds members to the simple lists; nothing closes them.
        Private ReadOnly NoMoreMembersAreAllowed As Boolean = False

        ' Read by IFCFlatLayer.ClassificationReferences.vb and IFCFlatLayer.ProjectUnits.vb, nested so that part 013's Tables, which other
        ' files of this namespace import, stays the one they see.
        Friend NotInheritable Class Tables
            ''' <summary>
            ''' Referenced as IFCFlatLayer.Tables.IfcRelAssociatesClassification from inside the
            ''' class, and the value is a prefixed table key.
            ''' </summary>
            Public Const IfcRelAssociatesClassification As String = "IFC4:IfcRelAssociatesClassification"
        End Class

        Friend NotInheritable Class Attributes
            Public Const InternalKey As String = "InternalKey"
            ''' <summary>
            ''' Both are attribute keys: InternalKey holds its own name, and ObjectTypeOf points at
            ''' IfcObject.IsTypedBy in "IFC4:" form.
            ''' </summary>
            Public Const ObjectTypeOf As String = "IFC4:IfcObject.IsTypedBy"
        End Class

        Friend NotInheritable Class TableNames
            ''' <summary>
            ''' The prefixed table key of the project entity.
            ''' </summary>
            Public Const Project As String = "IFC4:IfcProject"
        End Class

        ' Read by IFCFlatLayer.ClassificationReferences.vb: the name a classification without one gets, and the
        ' relation entity of the type-to-occurrence jump column.
        Friend NotInheritable Class Strings
            ''' <summary>
            ''' A bare entity name with no "IFC4:" prefix, used as text rather than as a table key.
            ''' </summary>
            Public Const IfcClassification As String = "IfcClassification"
        End Class

        Friend NotInheritable Class Entities
            ''' <summary>
            ''' A bare entity name, unlike the prefixed keys in Tables and TableNames.
            ''' </summary>
            Public Const IfcRelDefinesByType As String = "IfcRelDefinesByType"
        End Class
    End Class

    Namespace OctreeSearch
        ''' <summary>
        ''' The nested namespace makes the full path OctreeSearch.IFC under this namespace, so these
        ''' members do not clash with the other IFC names here.
        ''' </summary>
        Friend NotInheritable Class IFC
            Public Const ObjectPlacement As String = "IFC4:IfcProduct.ObjectPlacement"
            Friend NotInheritable Class Classifications
                ''' <summary>
                ''' Classification keys that hold their own names.
                ''' </summary>
                Public Const Default_16_digits As String = "Default_16_digits"
                Public Const Spaces_16_digits As String = "Spaces_16_digits"
            End Class
        End Class
    End Namespace

End Namespace

Namespace Lorrevan.Developer.Core.Modules.IFC4Layers
    ''' <summary>
    ''' This module sits in a separate namespace, so only files importing that namespace see it. Its
    ''' value "Elements" has the same text as ConstantsLocal.LAYER_ELEMENTS.
    ''' </summary>
    Friend Module RemoveAssembliesNames
        Public Const MODEL_ELEMENTS_TABLE_NAME As String = "Elements"
    End Module
End Namespace
