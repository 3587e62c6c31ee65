' Builds the string keys that identify IFC2x3 classifications in a model's cube: fixed group keys,
' root keys and format templates for inheritance, model and type hierarchies. The shared functions
' fill the inheritance-hierarchy template with an uppercased entity type and use that key to
' register a classification under a given parent.
Namespace simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications

    ''' <summary>
    ''' Template keys carry numbered placeholders filled by String.Format; root keys are the same
    ''' prefix without the trailing segment.
    ''' </summary>
    Public Const IFC2X3_INHERITANCEHIERARCHY_KEY As String = "IFC2X3:C:IH:{0}"
    Public Const IFC2X3_INHERITANCEHIERARCHY_ROOT_KEY As String = "IFC2X3:C:IH"
    Public Const IFC2X3_MODELHIERARCHY_KEY As String = "IFC2X3:C:MH:{0}"
    Public Const IFC2X3_MODELHIERARCHY_ROOT_KEY As String = "IFC2X3:C:MH"
    Public Const IFC2X3_TYPEHIERARCHY_KEY As String = "IFC2X3:C:TH:{0}"
    ''' <summary>
    ''' Two placeholders, so callers must pass two arguments to String.Format; the next key needs
    ''' three.
    ''' </summary>
    Public Const IFC2X3_TYPEHIERARCHYNAME_KEY As String = "IFC2X3:C:TH:{0}:{1}"
    Public Const IFC2X3_TYPEHIERARCHYNAMEWITHSUBTYPE_KEY As String = "IFC2X3:C:TH:{0}:{1}:{2}"
    ''' <summary>
    ''' Group keys have no placeholders and are used verbatim.
    ''' </summary>
    Public Const KEY_GROUPS_GROUP As String = "IFC2X3:GROUPS:GROUP"
    Public Const KEY_GROUPS_ASSET As String = "IFC2X3:GROUPS:ASSET"
    Public Const KEY_GROUPS_INVENTORY As String = "IFC2X3:GROUPS:INVENTORY"
    Public Const KEY_GROUPS_SYSTEM As String = "IFC2X3:GROUPS:SYSTEM"
    Public Const KEY_GROUPS_ELECTRICALCIRCUIT As String = "IFC2X3:GROUPS:ELECTRICALCIRCUIT"
    Public Const KEY_GROUPS_ZONE As String = "IFC2X3:GROUPS:ZONE"
    Public Const KEY_GROUPS_TYPE As String = "IFC2X3:GROUPS:TYPE"

    ''' <summary>
    ''' The private constructor blocks instantiation, so the class is used only through its
    ''' constants and shared functions.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the IFC2X3_INHERITANCEHIERARCHY_ROOT_KEY key.
    ''' </summary>
    ''' <returns>IFC2X3_INHERITANCEHIERARCHY_ROOT_KEY key.</returns>
    Public Shared Function GetInheritanceHierarchyRootKey() As String
        Return IFC2X3_INHERITANCEHIERARCHY_ROOT_KEY
    End Function

    ''' <summary>
    ''' Returns the IFC2X3_INHERITANCEHIERARCHY_KEY key for an entity type.
    ''' </summary>
    ''' <returns>IFC2X3_INHERITANCEHIERARCHY_KEY key.</returns>
    Public Shared Function GetInheritanceHierarchyKey(ByVal entityType As String) As String
        ' Uppercasing makes "wall" and "WALL" produce the same key, "IFC2X3:C:IH:WALL"; a Nothing
        ' entityType throws here.
        Return String.Format(IFC2X3_INHERITANCEHIERARCHY_KEY, entityType.ToUpper)
    End Function


    ''' <summary>
    ''' Get the IFC2x3 InheritanceHierarchy SemanticClassification.
    ''' </summary>
    ''' <param name="model">The model.</param>
    ''' <param name="entityType">The type name e.g. WALL.</param>
    ''' <param name="schemaName">The schema name e.g. "IFC 2x3"</param>
    ''' <param name="parentClassification">The parent classification.</param>
    ''' <returns>The IFC2x3 SemanticClassification.</returns>
    Public Shared Function GetInheritanceHierarchyClassification(ByVal model As DataCube.DataModel.Model,
                                                                 ByVal entityType As String,
                                                                 ByVal schemaName As String,
                                                                 ByVal parentClassification As DataCube.Identification.SemanticClassification) As DataCube.Identification.SemanticClassification
        ' Only the key is uppercased, while name and description keep the caller's casing. The
        ' identifier is lowercased, e.g. schemaName "IFC 2x3" with entityType "Wall" gives "ifc
        ' 2x3-vererbungshierarchie-wall".
        Return model.Cube.Classifications.Add(GetInheritanceHierarchyKey(entityType),
                                              entityType,
                                              String.Format("{0} - Vererbungshierarchie", entityType),
                                              Identities.GetIAIIdenitificationSource(model),
                                              String.Format("{0}-vererbungshierarchie-{1}", schemaName.ToLower, entityType.ToLower),
                                              parentClassification)
    End Function

End Class
End Namespace
