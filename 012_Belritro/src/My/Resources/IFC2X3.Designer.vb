' The IFC2x3 identity texts that Identities.KeysAndIdentities.vb reads (My.Resources.IFC2X3), missing from the first
' commit: the key formats and metadata keys carry the values of the matching constants in
' Identities.Constants.vb, the other texts plain wording made from their names. It stands in the IFC2x3
' namespace so that My.Resources there binds here, not to part 009's Core.My.Resources.
Namespace Simplebim.Developer.Core.Libraries.IFC2x3.My.Resources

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
                Return ResourceManager.GetString("EntityUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("AttributeUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlainEntityUniqueKey() As String
            Get
                Return ResourceManager.GetString("PlainEntityUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlainAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("PlainAttributeUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("JumpAttributeUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatForeignAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatForeignAttributeUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatAttributeUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeAttributeIKey() As String
            Get
                Return ResourceManager.GetString("TypeAttributeIKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatPropertySingleValueUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatPropertySingleValueUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatSpecialPropertySetUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatSpecialPropertySetUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatQuantityUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatQuantityUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatClassificationReferenceUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatClassificationReferenceUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatMaterialUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatMaterialUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatProfileUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatProfileUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypePropertySingleValueIKey() As String
            Get
                Return ResourceManager.GetString("TypePropertySingleValueIKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatTypeQuantityUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatTypeQuantityUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeClassificationReferenceIKey() As String
            Get
                Return ResourceManager.GetString("TypeClassificationReferenceIKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeMaterialIKey() As String
            Get
                Return ResourceManager.GetString("TypeMaterialIKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeProfileIKey() As String
            Get
                Return ResourceManager.GetString("TypeProfileIKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnitSiUniqueKey() As String
            Get
                Return ResourceManager.GetString("UnitSiUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatActorAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatActorAttributeUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatPersonAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatPersonAttributeUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatAddressAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatAddressAttributeUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatSystemAttributeUniqueKey() As String
            Get
                Return ResourceManager.GetString("FlatSystemAttributeUniqueKey", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyAttributeType() As String
            Get
                Return ResourceManager.GetString("AttributeKeyAttributeType", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyIsType() As String
            Get
                Return ResourceManager.GetString("AttributeKeyIsType", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyParsingType() As String
            Get
                Return ResourceManager.GetString("AttributeKeyParsingType", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyPrimitiveName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyPrimitiveName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyDefinedTypeName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyDefinedTypeName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceTypeName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceTypeName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceClassificationName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceClassificationName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceClassificationRefObjName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceClassificationRefObjName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceClassificationSource() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceClassificationSource", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceClassificationEdition() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceClassificationEdition", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyFlatClassificationReferenceIfcClassificationName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyFlatClassificationReferenceIfcClassificationName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyMaterialReferenceTypeName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyMaterialReferenceTypeName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeKeyMaterialReferenceAttributeName() As String
            Get
                Return ResourceManager.GetString("AttributeKeyMaterialReferenceAttributeName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpIdentityAttributeKeyTargetEntity() As String
            Get
                Return ResourceManager.GetString("JumpIdentityAttributeKeyTargetEntity", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpIdentityAttributeKeySourceEntity() As String
            Get
                Return ResourceManager.GetString("JumpIdentityAttributeKeySourceEntity", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpIdentityAttributeKeySourceAttribute() As String
            Get
                Return ResourceManager.GetString("JumpIdentityAttributeKeySourceAttribute", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property FlatLowerCaseName() As String
            Get
                Return ResourceManager.GetString("FlatLowerCaseName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property TypeUpperCaseName() As String
            Get
                Return ResourceManager.GetString("TypeUpperCaseName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property Type() As String
            Get
                Return ResourceManager.GetString("Type", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceName() As String
            Get
                Return ResourceManager.GetString("SourceName", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceDescription() As String
            Get
                Return ResourceManager.GetString("SourceDescription", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceSchemaLocation() As String
            Get
                Return ResourceManager.GetString("SourceSchemaLocation", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceExpresLocation() As String
            Get
                Return ResourceManager.GetString("SourceExpresLocation", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property JumpIdentityDescription() As String
            Get
                Return ResourceManager.GetString("JumpIdentityDescription", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property NameClassificationReference() As String
            Get
                Return ResourceManager.GetString("NameClassificationReference", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrimitiveNameClassificationReference() As String
            Get
                Return ResourceManager.GetString("PrimitiveNameClassificationReference", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property NameMaterialReference() As String
            Get
                Return ResourceManager.GetString("NameMaterialReference", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrimitiveNameMaterialReference() As String
            Get
                Return ResourceManager.GetString("PrimitiveNameMaterialReference", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property NameMaterialReferenceForType() As String
            Get
                Return ResourceManager.GetString("NameMaterialReferenceForType", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlainNamespaceSuffix() As String
            Get
                Return ResourceManager.GetString("PlainNamespaceSuffix", Global.Belritro.My.Resources.Resources.Culture)
            End Get
        End Property

    End Class

End Namespace
