' Finds or creates the classification item under item whose name matches classification, ignoring
' case. A childless item is returned as it is. Otherwise the item itself is matched first by its
' Group or Name metadata, then each direct child by its Group or Category metadata. Only when none
' of these match is an item got or added under a key built from item's SourceKey and the
' upper-cased name.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Libraries.DC.Models.Classification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

' Members of IFCFlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Namespace simplebim.Developer.Core.Modules.IFC4Layers
    Partial Public NotInheritable Class IFCFlatLayer

        Private Function GetOrAddClassificationItemHierarchy(item As DataCube.Identification.ClassificationBase, classification As String, group As String, category As String, model As Model) As DataCube.Identification.ClassificationBase
            Dim existing As String = String.Empty
            ' A childless item is returned before any metadata check, even when its name differs
            ' from classification.
            If Not item.HasChildren Then Return item
            ' Both sides are upper-cased, so "wall" and "WALL" count as the same name.
            If item.Metadata.TryGetValue(NameOf(ClassificationGroup.Group), existing) AndAlso classification.ToUpper = existing.ToUpper Then Return item
            If item.Metadata.TryGetValue(NameOf(ClassificationItem.Name), existing) AndAlso classification.ToUpper = existing.ToUpper Then Return item

            If item.HasChildren Then
                For Each child In item.Children
                    If child.Metadata.TryGetValue(NameOf(ClassificationGroup.Group), existing) AndAlso classification.ToUpper = existing.ToUpper Then
                        Return child
                    End If
                    If child.Metadata.TryGetValue(NameOf(ClassificationCategory.Category), existing) AndAlso classification.ToUpper = existing.ToUpper Then
                        Return child
                    End If
                Next
            End If

            Dim predefinedKey = Libraries.IFC4.Classifications.GetGroupCategoryPredefinedKey(item.SourceKey, classification.ToUpper)
            ' For category "A", group "B" and classification "wall", the name passed here is
            ' "A.B.WALL", and the new item is parented to item.
            Dim classificationItemchild = model.Cube.Classifications.GetOrAddClassificationItem(predefinedKey, classification, String.Format("{0}.{1}.{2}", category, group, classification.ToUpper), Libraries.DC.Identities.GetBsiIdentificationSource(model.Cube), CType(item, SemanticClassification))
            ' The upper-cased classification is stored as the InternalKey metadata of the item
            ' that is returned.
            classificationItemchild.Metadata.SetItem(Attributes.InternalKey, classification.ToUpper)
            Return classificationItemchild
        End Function

End Class
End Namespace
