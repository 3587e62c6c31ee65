Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

    ' Names Identities.FlatProperties.vb reads, written from its calls: the namespace of the set-value column
    ' of the flat property helpers (beside the Ifc and Simplebim namespaces the other columns get),
    ' and the table and column names GetListOfListColumns and AddClassifyEntityAndListOfListFields
    ' look up by name, each holding its own name.
    Private Const IfcPropertyName As String = Libraries.DC.KnownNamespaces.Ifc
    Private Const PropertyName As String = "PropertyName"
    Private Const IfcListOfListField As String = "IfcListOfListField"
    Private Const IfcExternalReferenceRelationshipToPropertySet As String = "IfcExternalReferenceRelationshipToPropertySet"
    Private Const IfcExternalReferenceRelationshipIdentification As String = "IfcExternalReferenceRelationshipIdentification"
    Private Const IfcApplicationIDENTIFIER As String = "IfcApplicationIDENTIFIER"
    Private Const IfcApplicationVersion As String = "IfcApplicationVersion"
    Private Const IfcClassificationReferenceClassificationNotationDES As String = "IfcClassificationReferenceClassificationNotationDES"
    Private Const IfcClassificationReferenceANY As String = "IfcClassificationReferenceANY"
    Private Const IfcClassificationLocation As String = "IfcClassificationLocation"
    Private Const IfcPropertyTypeENUMERATION_ReferencesIfcSimplePropertyTemplate As String = "IfcPropertyTypeENUMERATION_ReferencesIfcSimplePropertyTemplate"

End Class
End Namespace
