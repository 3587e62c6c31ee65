' Builds string keys and adds classifications for a type hierarchy to a model's cube. Each key
' starts with "type." followed by upper-cased parts, either a single item or a subtype or entity
' name joined to a type name. Every Add helper registers a classification under such a key with
' the model's IAI identification source and a caller-supplied parent, so entries form a tree and a
' parent must exist before its children. The derived, userdefined and plain-named helpers also
' store the raw item string in metadata, while the type-name helpers do not.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Common
Imports Belritro.simplebim.Developer.Core.DataCube.Filter
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Controller
Namespace simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications

#Region "TypeHierarchy"
    ''' <summary>
    ''' Upper-casing makes the key independent of the item's casing: "IfcWall" and "IFCWALL" both
    ''' give "type.IFCWALL". A Nothing item throws on ToUpper.
    ''' </summary>
    Public Shared Function GetTypeHierarchyKey(item As String) As String
        Return String.Format("type.{0}", item.ToUpper)
    End Function
    ''' <summary>
    ''' Helper for exporter to get predefined type type name IDS key
    ''' Use this when constructing the IDS check
    ''' </summary>
    ''' <param name="subtype">subtype</param>
    ''' <param name="typeName">type name</param>
    ''' <returns>IDS identity</returns>
    Public Shared Function GetTypeHierarchyPredefinedTypeNameKey(subtype As String, typeName As String) As String
        ' The subtype and type name are joined with a dot after the prefix: subtype "Door" and
        ' type name "d1" give "type.DOOR.D1". This lets the same type name under different
        ' subtypes get different keys.
        Return String.Format("type.{0}.{1}", subtype.ToUpper, typeName.ToUpper)
    End Function
    ''' <summary>
    ''' Helper for exporter to get not predefined type name IDS key
    ''' Use this when constructing the IDS check
    ''' </summary>
    ''' <param name="entityName">ifc entity name</param>
    ''' <param name="typeName">type name</param>
    ''' <returns>IDS identity</returns>
    Public Shared Function GetTypeHierarchyNotPredefinedTypeNameKey(entityName As String, typeName As String) As String
        ' The format matches the predefined variant, so an entity name that equals a subtype
        ' string, with the same type name, yields the identical key. Only the meaning of the first
        ' argument differs.
        Return String.Format("type.{0}.{1}", entityName.ToUpper, typeName.ToUpper)
    End Function

    Private Shared Function AddTypeHierarchyItemClassification(model As Model,
                                                               item As String,
                                                               description As String,
                                                               parentClassification As SemanticClassification
                                                               ) As SemanticClassification
        ' The key is built from item, and item is also used unchanged as the display name. The
        ' caller's description is passed through, and no metadata is written.
        Return model.Cube.Classifications.Add(GetTypeHierarchyKey(item),
                                              item,
                                              description,
                                              Identities.GetIAIIdenitificationSource(model),
                                              parentClassification
                                              )
    End Function

    Private Shared Function AddPlainNamedClassification(model As Model,
                                                        item As String,
                                                        parentClassification As SemanticClassification
                                                        ) As SemanticClassification
        ' The classification shows this converted form of the item as its name, while the key is
        ' still built from the raw item.
        Dim plainName As String = Identities.GetPlainName(item, True)

        Dim typeClassification As SemanticClassification
        ' Both name and description become the plain name; String.Format("{0}", plainName) returns
        ' that same text.
        typeClassification = model.Cube.Classifications.Add(GetTypeHierarchyKey(item),
                                                            plainName,
                                                            String.Format("{0}", plainName),
                                                            Identities.GetIAIIdenitificationSource(model),
                                                            parentClassification
                                                            )
        ' The raw item goes into metadata because the visible name now holds the plain form and no
        ' longer matches it.
        typeClassification.Metadata.SetItem(TypeHierarchyMetadata.key, item)

        Return typeClassification
    End Function

    Private Shared Function AddDerivedTypeHierarchyClassification(model As Model,
                                                                  item As String,
                                                                  parentClassification As SemanticClassification
                                                                  ) As SemanticClassification
        Dim typeClassification As SemanticClassification
        ' The description is generated from the item and the plain form of the parent's name, so
        ' parentClassification must not be Nothing here. With item "MyWall" and parent name p, it
        ' reads "simplebim userdefined MyWall subtype of " followed by GetPlainName(p, True).
        typeClassification = model.Cube.Classifications.Add(GetTypeHierarchyKey(item),
                                                            item,
                                                            $"simplebim userdefined {item} subtype of {Identities.GetPlainName(parentClassification.Name, True)}",
                                                            Identities.GetIAIIdenitificationSource(model),
                                                            parentClassification
                                                            )
        ' The unchanged item is kept in metadata, the same as in the plain-named helper, so
        ' callers can read it back from the classification.
        typeClassification.Metadata.SetItem(TypeHierarchyMetadata.key, item)

        Return typeClassification
    End Function

    ''' <summary>
    ''' Helper for importer to get the Type Hierarchy userdefined classification
    ''' Use this when constructing the correspondong object
    ''' </summary>
    Public Shared Function AddTypeHierarchyUserdefinedClassification(model As Model,
                                                                     item As String,
                                                                     description As String,
                                                                     parentClassification As SemanticClassification
                                                                     ) As SemanticClassification
        ' The generated text is used only when description is Nothing or empty, and only in that
        ' case is parentClassification.Name read. A supplied description leaves the parent
        ' untouched here.
        If String.IsNullOrEmpty(description) Then description = $"simplebim userdefined {item} subtype of {Identities.GetPlainName(parentClassification.Name, True)}"

        Dim typeClassification As SemanticClassification
        ' The key, name and metadata match AddDerivedTypeHierarchyClassification for the same
        ' item, so the two helpers differ only in whether a description may be supplied.
        typeClassification = model.Cube.Classifications.Add(GetTypeHierarchyKey(item),
                                                            item,
                                                            description,
                                                            Identities.GetIAIIdenitificationSource(model),
                                                            parentClassification
                                                            )
        typeClassification.Metadata.SetItem(TypeHierarchyMetadata.key, item)

        Return typeClassification
    End Function

    ''' <summary>
    ''' Helper for importer to get the Type Hierarchy predefined type type name classification
    ''' Use this when constructing the correspondong object
    ''' </summary>
    Public Shared Function AddTypeHierarchyPredefinedTypeTypeNameClassification(model As Model,
                                                                               subtype As String,
                                                                               typeName As String,
                                                                               description As String,
                                                                               parentClassification As SemanticClassification
                                                                               ) As SemanticClassification
        Dim typeClassification As SemanticClassification
        ' The key uses the upper-cased subtype and type name, but the classification name keeps
        ' typeName's original casing. No metadata entry is added, unlike the item-based helpers.
        typeClassification = model.Cube.Classifications.Add(GetTypeHierarchyPredefinedTypeNameKey(subtype, typeName),
                                                            typeName,
                                                            description,
                                                            Identities.GetIAIIdenitificationSource(model),
                                                            parentClassification
                                                            )

        Return typeClassification
    End Function

    ''' <summary>
    ''' Helper for exporter to add the Type Hierarchy 
    ''' </summary>
    Public Shared Function AddTypeHierarchyNotPredefinedTypeTypeNameClassification(model As Model,
                                                                                  entityName As String,
                                                                                  typeName As String,
                                                                                  description As String,
                                                                                  parentClassification As SemanticClassification
                                                                                  ) As SemanticClassification
        Dim typeClassification As SemanticClassification
        ' The key is built from the entity name and type name instead of a subtype, in the same
        ' format. The description and parent are passed through unchanged, and no metadata is
        ' written.
        typeClassification = model.Cube.Classifications.Add(GetTypeHierarchyNotPredefinedTypeNameKey(entityName, typeName),
                                                            typeName,
                                                            description,
                                                            Identities.GetIAIIdenitificationSource(model),
                                                            parentClassification
                                                            )

        Return typeClassification
    End Function

#End Region
End Class
End Namespace
