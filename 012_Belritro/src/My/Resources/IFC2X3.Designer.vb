' The IFC2x3 identity texts that Identities.2.vb reads (My.Resources.IFC2X3), missing from the first
' commit: the key formats and metadata keys carry the values of the matching constants in
' Identities.vb, the other texts plain wording made from their names.
Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend NotInheritable Class IFC2X3

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Belritro.simplebim.Developer.Core.Libraries.IFC2x3.IFC2X3", GetType(IFC2X3).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property EntityUniqueKey() As String
            Get
                Return ResourceManager.GetString("EntityUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("AttributeUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlainEntityUniqueKey() As String
            Get
                Return ResourceManager.GetString("PlainEntityUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlainAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("PlainAttributeUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("JumpAttributeUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatForeignAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatForeignAttributeUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatAttributeUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeAttributeIKey() As String
            Get
                Return ResourceManager.GetString("TypeAttributeIKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatPropertySingleValueUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatPropertySingleValueUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatSpecialPropertySetUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatSpecialPropertySetUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatQuantityUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatQuantityUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatClassificationReferenceUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatClassificationReferenceUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatMaterialUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatMaterialUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatProfileUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatProfileUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypePropertySingleValueIKey() As String
            Get
                Return ResourceManager.GetString("TypePropertySingleValueIKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatTypeQuantityUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatTypeQuantityUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeClassificationReferenceIKey() As String
            Get
                Return ResourceManager.GetString("TypeClassificationReferenceIKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeMaterialIKey() As String
            Get
                Return ResourceManager.GetString("TypeMaterialIKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeProfileIKey() As String
            Get
                Return ResourceManager.GetString("TypeProfileIKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnitSiUniqueKey() As String
            Get
                Return ResourceManager.GetString("UnitSiUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatActorAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatActorAttributeUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatPersonAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatPersonAttributeUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatAddressAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatAddressAttributeUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatSystemAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatSystemAttributeUniqueKey", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyAttributeType() As String
            Get
                Return ResourceManager.GetString("AttributeKeyAttributeType", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyIsType() As String
            Get
                Return ResourceManager.GetString("AttributeKeyIsType", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyParsingType() As String
            Get
                Return ResourceManager.GetString("AttributeKeyParsingType", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyPrimitiveName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyPrimitiveName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyDefinedTypeName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyDefinedTypeName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceTypeName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceTypeName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceClassificationName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceClassificationName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceClassificationRefObjName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceClassificationRefObjName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceClassificationSource() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceClassificationSource", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceClassificationEdition() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceClassificationEdition", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceIfcClassificationName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceIfcClassificationName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyMaterialReferenceTypeName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyMaterialReferenceTypeName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyMaterialReferenceAttributeName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyMaterialReferenceAttributeName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpIdentityAttributeKeyTargetEntity() As String
            Get
                Return ResourceManager.GetString("JumpIdentityAttributeKeyTargetEntity", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpIdentityAttributeKeySourceEntity() As String
            Get
                Return ResourceManager.GetString("JumpIdentityAttributeKeySourceEntity", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpIdentityAttributeKeySourceAttribute() As String
            Get
                Return ResourceManager.GetString("JumpIdentityAttributeKeySourceAttribute", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatLowerCaseName() As String
            Get
                Return ResourceManager.GetString("FlatLowerCaseName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeUpperCaseName() As String
            Get
                Return ResourceManager.GetString("TypeUpperCaseName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property Type() As String
            Get
                Return ResourceManager.GetString("Type", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceName() As String
            Get
                Return ResourceManager.GetString("SourceName", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceDescription() As String
            Get
                Return ResourceManager.GetString("SourceDescription", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceSchemaLocation() As String
            Get
                Return ResourceManager.GetString("SourceSchemaLocation", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceExpresLocation() As String
            Get
                Return ResourceManager.GetString("SourceExpresLocation", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpIdentityDescription() As String
            Get
                Return ResourceManager.GetString("JumpIdentityDescription", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property NameClassificationReference() As String
            Get
                Return ResourceManager.GetString("NameClassificationReference", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrimitiveNameClassificationReference() As String
            Get
                Return ResourceManager.GetString("PrimitiveNameClassificationReference", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property NameMaterialReference() As String
            Get
                Return ResourceManager.GetString("NameMaterialReference", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrimitiveNameMaterialReference() As String
            Get
                Return ResourceManager.GetString("PrimitiveNameMaterialReference", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property NameMaterialReferenceForType() As String
            Get
                Return ResourceManager.GetString("NameMaterialReferenceForType", Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlainNamespaceSuffix() As String
            Get
                Return ResourceManager.GetString("PlainNamespaceSuffix", Resources.Culture)
            End Get
        End Property

    End Class

End Namespace
