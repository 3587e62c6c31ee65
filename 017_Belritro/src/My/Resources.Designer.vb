' Missing from the first commit: the strongly typed class over My/Resources.resx, with the
' strings the layers and templates of this part read.
Option Strict On
Option Explicit On

' 017's code reads My.Resources from the Simplebim namespaces, where 009's My.Resources is nearer than Belritro.My.
Namespace Global.Belritro.Simplebim.Developer.Core.My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Belritro.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property approved() As String
            Get
                Return ResourceManager.GetString("approved")
            End Get
        End Property

        Friend ReadOnly Property attributeAssignedTo() As String
            Get
                Return ResourceManager.GetString("attributeAssignedTo")
            End Get
        End Property

        Friend ReadOnly Property attributeHasAssignments() As String
            Get
                Return ResourceManager.GetString("attributeHasAssignments")
            End Get
        End Property

        Friend ReadOnly Property attributeParentAttributesOf() As String
            Get
                Return ResourceManager.GetString("attributeParentAttributesOf")
            End Get
        End Property

        Friend ReadOnly Property attributeParentGlobalIdOf() As String
            Get
                Return ResourceManager.GetString("attributeParentGlobalIdOf")
            End Get
        End Property

        Friend ReadOnly Property attributeReferencedBy() As String
            Get
                Return ResourceManager.GetString("attributeReferencedBy")
            End Get
        End Property

        Friend ReadOnly Property attributeRelatedObjects() As String
            Get
                Return ResourceManager.GetString("attributeRelatedObjects")
            End Get
        End Property

        Friend ReadOnly Property attributeRelatingGroup() As String
            Get
                Return ResourceManager.GetString("attributeRelatingGroup")
            End Get
        End Property

        Friend ReadOnly Property attributeRelatingGroupIfc2x3() As String
            Get
                Return ResourceManager.GetString("attributeRelatingGroupIfc2x3")
            End Get
        End Property

        Friend ReadOnly Property attributeRelatingObject() As String
            Get
                Return ResourceManager.GetString("attributeRelatingObject")
            End Get
        End Property

        Friend ReadOnly Property Classification() As String
            Get
                Return ResourceManager.GetString("Classification")
            End Get
        End Property

        Friend ReadOnly Property classificationAssignment() As String
            Get
                Return ResourceManager.GetString("classificationAssignment")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupCategory() As String
            Get
                Return ResourceManager.GetString("classificationGroupCategory")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupGroupedSurfaces() As String
            Get
                Return ResourceManager.GetString("classificationGroupGroupedSurfaces")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupShadingDevices() As String
            Get
                Return ResourceManager.GetString("classificationGroupShadingDevices")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupSpaceAttributes() As String
            Get
                Return ResourceManager.GetString("classificationGroupSpaceAttributes")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupSpaceBoundaries() As String
            Get
                Return ResourceManager.GetString("classificationGroupSpaceBoundaries")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupSpaceBoundaryAlternative() As String
            Get
                Return ResourceManager.GetString("classificationGroupSpaceBoundaryAlternative")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupSpaceBoundaryGrouping() As String
            Get
                Return ResourceManager.GetString("classificationGroupSpaceBoundaryGrouping")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupSubstitutions() As String
            Get
                Return ResourceManager.GetString("classificationGroupSubstitutions")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupSupplements() As String
            Get
                Return ResourceManager.GetString("classificationGroupSupplements")
            End Get
        End Property

        Friend ReadOnly Property classificationGroupSurfaceAttributesSpace() As String
            Get
                Return ResourceManager.GetString("classificationGroupSurfaceAttributesSpace")
            End Get
        End Property

        Friend ReadOnly Property ClassificationHeader() As String
            Get
                Return ResourceManager.GetString("ClassificationHeader")
            End Get
        End Property

        Friend ReadOnly Property classificationObjectDefinition() As String
            Get
                Return ResourceManager.GetString("classificationObjectDefinition")
            End Get
        End Property

        Friend ReadOnly Property ClassificationReference() As String
            Get
                Return ResourceManager.GetString("ClassificationReference")
            End Get
        End Property

        Friend ReadOnly Property classificationSpace() As String
            Get
                Return ResourceManager.GetString("classificationSpace")
            End Get
        End Property

        Friend ReadOnly Property classificationSpatialDecomposition() As String
            Get
                Return ResourceManager.GetString("classificationSpatialDecomposition")
            End Get
        End Property

        Friend ReadOnly Property Column() As String
            Get
                Return ResourceManager.GetString("Column")
            End Get
        End Property

        Friend ReadOnly Property ColumnDetails() As String
            Get
                Return ResourceManager.GetString("ColumnDetails")
            End Get
        End Property

        Friend ReadOnly Property columnDirectionSense() As String
            Get
                Return ResourceManager.GetString("columnDirectionSense")
            End Get
        End Property

        Friend ReadOnly Property ColumnHeader() As String
            Get
                Return ResourceManager.GetString("ColumnHeader")
            End Get
        End Property

        Friend ReadOnly Property columnVoidsPostPercentage() As String
            Get
                Return ResourceManager.GetString("columnVoidsPostPercentage")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationAddCoordinatePoints() As String
            Get
                Return ResourceManager.GetString("ConfigurationAddCoordinatePoints")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationIncludeBuildingsFillings() As String
            Get
                Return ResourceManager.GetString("ConfigurationIncludeBuildingsFillings")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationIncludeBuildingsStoreys() As String
            Get
                Return ResourceManager.GetString("ConfigurationIncludeBuildingsStoreys")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationIncludeLayerAssignmentsColors() As String
            Get
                Return ResourceManager.GetString("ConfigurationIncludeLayerAssignmentsColors")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationIncludeSpaces() As String
            Get
                Return ResourceManager.GetString("ConfigurationIncludeSpaces")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationIncludeSpatialDecomposition() As String
            Get
                Return ResourceManager.GetString("ConfigurationIncludeSpatialDecomposition")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationIncludeStandaloneFills() As String
            Get
                Return ResourceManager.GetString("ConfigurationIncludeStandaloneFills")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationIncludeWallAssemblies() As String
            Get
                Return ResourceManager.GetString("ConfigurationIncludeWallAssemblies")
            End Get
        End Property

        Friend ReadOnly Property ConfigurationIncludeZones() As String
            Get
                Return ResourceManager.GetString("ConfigurationIncludeZones")
            End Get
        End Property

        Friend ReadOnly Property description() As String
            Get
                Return ResourceManager.GetString("description")
            End Get
        End Property

        Friend ReadOnly Property ErrorText_ModuleException() As String
            Get
                Return ResourceManager.GetString("ErrorText_ModuleException")
            End Get
        End Property

        Friend ReadOnly Property formatGroupTypeDescription() As String
            Get
                Return ResourceManager.GetString("formatGroupTypeDescription")
            End Get
        End Property

        Friend ReadOnly Property formatGroupTypeName() As String
            Get
                Return ResourceManager.GetString("formatGroupTypeName")
            End Get
        End Property

        Friend ReadOnly Property Hidden() As String
            Get
                Return ResourceManager.GetString("Hidden")
            End Get
        End Property

        Friend ReadOnly Property identityExcludedGroupTable() As String
            Get
                Return ResourceManager.GetString("identityExcludedGroupTable")
            End Get
        End Property

        Friend ReadOnly Property identityGroupTable() As String
            Get
                Return ResourceManager.GetString("identityGroupTable")
            End Get
        End Property

        Friend ReadOnly Property identityObjectType() As String
            Get
                Return ResourceManager.GetString("identityObjectType")
            End Get
        End Property

        Friend ReadOnly Property identityPredefinedTypeShadingDevices() As String
            Get
                Return ResourceManager.GetString("identityPredefinedTypeShadingDevices")
            End Get
        End Property

        Friend ReadOnly Property identityPredefinedTypeSpaceBoundaryAlternative() As String
            Get
                Return ResourceManager.GetString("identityPredefinedTypeSpaceBoundaryAlternative")
            End Get
        End Property

        Friend ReadOnly Property identityPredefinedTypeSurfaceAttributesSpace() As String
            Get
                Return ResourceManager.GetString("identityPredefinedTypeSurfaceAttributesSpace")
            End Get
        End Property

        Friend ReadOnly Property IfcBaseSurfaceIdentifierName() As String
            Get
                Return ResourceManager.GetString("IfcBaseSurfaceIdentifierName")
            End Get
        End Property

        Friend ReadOnly Property ifcEntity() As String
            Get
                Return ResourceManager.GetString("ifcEntity")
            End Get
        End Property

        Friend ReadOnly Property IFCFlatLayerDescription() As String
            Get
                Return ResourceManager.GetString("IFCFlatLayerDescription")
            End Get
        End Property

        Friend ReadOnly Property IFCFlatLayerName() As String
            Get
                Return ResourceManager.GetString("IFCFlatLayerName")
            End Get
        End Property

        Friend ReadOnly Property ifcName() As String
            Get
                Return ResourceManager.GetString("ifcName")
            End Get
        End Property

        Friend ReadOnly Property IfcProductIdentifierName() As String
            Get
                Return ResourceManager.GetString("IfcProductIdentifierName")
            End Get
        End Property

        Friend ReadOnly Property IFCTable_TypeObject() As String
            Get
                Return ResourceManager.GetString("IFCTable_TypeObject")
            End Get
        End Property

        Friend ReadOnly Property IncludeLayerAssignments() As String
            Get
                Return ResourceManager.GetString("IncludeLayerAssignments")
            End Get
        End Property

        Friend ReadOnly Property InverseLayerColumnName() As String
            Get
                Return ResourceManager.GetString("InverseLayerColumnName")
            End Get
        End Property

        Friend ReadOnly Property LayerAssignmentClassificationName() As String
            Get
                Return ResourceManager.GetString("LayerAssignmentClassificationName")
            End Get
        End Property

        Friend ReadOnly Property LayerClasification() As String
            Get
                Return ResourceManager.GetString("LayerClasification")
            End Get
        End Property

        Friend ReadOnly Property metadataColumnName() As String
            Get
                Return ResourceManager.GetString("metadataColumnName")
            End Get
        End Property

        Friend ReadOnly Property metadataObjectType() As String
            Get
                Return ResourceManager.GetString("metadataObjectType")
            End Get
        End Property

        Friend ReadOnly Property metadataPredefinedType() As String
            Get
                Return ResourceManager.GetString("metadataPredefinedType")
            End Get
        End Property

        Friend ReadOnly Property metadataPropertySet() As String
            Get
                Return ResourceManager.GetString("metadataPropertySet")
            End Get
        End Property

        Friend ReadOnly Property modified() As String
            Get
                Return ResourceManager.GetString("modified")
            End Get
        End Property

        Friend ReadOnly Property NonSpatialClassificationName() As String
            Get
                Return ResourceManager.GetString("NonSpatialClassificationName")
            End Get
        End Property

        Friend ReadOnly Property ProgressTitle() As String
            Get
                Return ResourceManager.GetString("ProgressTitle")
            End Get
        End Property

        Friend ReadOnly Property PropertyHeader() As String
            Get
                Return ResourceManager.GetString("PropertyHeader")
            End Get
        End Property

        Friend ReadOnly Property PropertySet() As String
            Get
                Return ResourceManager.GetString("PropertySet")
            End Get
        End Property

        Friend ReadOnly Property sorting() As String
            Get
                Return ResourceManager.GetString("sorting")
            End Get
        End Property

        Friend ReadOnly Property Step_Attributes() As String
            Get
                Return ResourceManager.GetString("Step_Attributes")
            End Get
        End Property

        Friend ReadOnly Property Step_AxisCoordinates() As String
            Get
                Return ResourceManager.GetString("Step_AxisCoordinates")
            End Get
        End Property

        Friend ReadOnly Property Step_CopyJointGeometry() As String
            Get
                Return ResourceManager.GetString("Step_CopyJointGeometry")
            End Get
        End Property

        Friend ReadOnly Property Step_GridAxisDefinitions() As String
            Get
                Return ResourceManager.GetString("Step_GridAxisDefinitions")
            End Get
        End Property

        Friend ReadOnly Property Step_GroupsAndGrids() As String
            Get
                Return ResourceManager.GetString("Step_GroupsAndGrids")
            End Get
        End Property

        Friend ReadOnly Property Step_NonSpatialElements() As String
            Get
                Return ResourceManager.GetString("Step_NonSpatialElements")
            End Get
        End Property

        Friend ReadOnly Property Step_SpatialDecomposition() As String
            Get
                Return ResourceManager.GetString("Step_SpatialDecomposition")
            End Get
        End Property

        Friend ReadOnly Property Step_SpatialStructureElementCode() As String
            Get
                Return ResourceManager.GetString("Step_SpatialStructureElementCode")
            End Get
        End Property

        Friend ReadOnly Property Step_TypeObjectTable() As String
            Get
                Return ResourceManager.GetString("Step_TypeObjectTable")
            End Get
        End Property

        Friend ReadOnly Property StoreyDecompositionClassificationName() As String
            Get
                Return ResourceManager.GetString("StoreyDecompositionClassificationName")
            End Get
        End Property

        Friend ReadOnly Property tableGroupedSurfaces() As String
            Get
                Return ResourceManager.GetString("tableGroupedSurfaces")
            End Get
        End Property

        Friend ReadOnly Property tableOpenings() As String
            Get
                Return ResourceManager.GetString("tableOpenings")
            End Get
        End Property

        Friend ReadOnly Property tableShadingDevices() As String
            Get
                Return ResourceManager.GetString("tableShadingDevices")
            End Get
        End Property

        Friend ReadOnly Property tableSpaceAttributes() As String
            Get
                Return ResourceManager.GetString("tableSpaceAttributes")
            End Get
        End Property

        Friend ReadOnly Property tableSpaceBoundaries() As String
            Get
                Return ResourceManager.GetString("tableSpaceBoundaries")
            End Get
        End Property

        Friend ReadOnly Property tableSpaceBoundaryAlternative() As String
            Get
                Return ResourceManager.GetString("tableSpaceBoundaryAlternative")
            End Get
        End Property

        Friend ReadOnly Property tableSubstitutions() As String
            Get
                Return ResourceManager.GetString("tableSubstitutions")
            End Get
        End Property

        Friend ReadOnly Property value() As String
            Get
                Return ResourceManager.GetString("value")
            End Get
        End Property

        Friend ReadOnly Property valueNotDefined() As String
            Get
                Return ResourceManager.GetString("valueNotDefined")
            End Get
        End Property
    End Module
End Namespace
