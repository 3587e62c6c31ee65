' The section tags of the cube stream, which the files use and nothing defines: the kind of an object
' section (CubeStreamObjectType, read in Cube.vb) and the tag of a model, model view, reference geometry,
' geometry node or geometry buffer section (Cube.SectionType, the fullest of the names the files give it). Written from
' their callers; 0 stays free, as it marks the end of a section array.

''' <summary>Kinds of the object sections of a cube stream, numbered as GetStream (Cube.GetStream.vb) writes them;
''' the kinds no writer of the program writes take free numbers.</summary>
Friend Enum CubeStreamObjectType As Byte
    Version = 1
    MetadataCollection = 2
    CubeIdentificationSourceCollection = 5
    CubeIdentityCollection = 6
    CubeClassificationCollection = 7
    ReferenceGeometryCollection = 11
    CubeSettings = 49
    CubeIdentificationSchemaCollection = 50
    Apperance3DCollection = 61
    Apperance2DCollection = 68
    CubeModels = 80
    CubeModel = 81
    DelayingCubeModels
    NewModelView
    NewSubModelGroupView
    Reference
    State
    ''' <summary>The cube's string table (Cube.StringsAndStreamKeys.vb's strings), written after the other sections and read first.</summary>
    Strings
End Enum

Partial Public NotInheritable Class Cube

    ''' <summary>
    ''' Tags of the sections a cube stream holds for models, model views, reference geometry and geometry
    ''' nodes and buffers. The node classes give theirs through StreamSectionType; 65 is the transformation
    ''' node's (Geometry3DTransformationNode). The first three are the model section types Model's stream
    ''' constructor tells apart: the tag of the cube's models section (80, as GetStream writes it, the newest
    ''' layout) and two older ones, numbered like the table loaders' SaveFormat (67, 79).
    ''' </summary>
    Friend Enum SectionType As Byte
        ModelsVersion80 = 80
        ModelsVersion67 = 67
        significantlyImprovedFurtherRevisedVersion = 79
        ModelView = 4
        Metadata
        Settings
        ViewState
        FilteredInDefaults
        Classifications
        Appearance3DOverrides
        Appearance3DNodeOverrides
        Appearance2DOverrides
        Appearance2DNodeOverrides
        ReferenceGeometry2D
        ReferenceGeometry3DVersion1
        ReferenceGeometry3DVersion2
        ReferenceGeometry3DVersion3
        ReferenceGeometry3DVersion4
        ReferenceGeometry3DVersion5
        ReferenceGeometry3DVersion6
        Geometry2DBranchNode
        Geometry2DLeafNode
        Geometry2DLineStrip
        Geometry2DGridLine
        Geometry3DBranchNode
        Geometry3DLeafNode
        GroupCategories
        Groups
        GEOMETRY_CUBE_FLOAT
        GEOMETRY_CUBE_FLOAT_COMPACT
        GEOMETRY_CUBE_FLOAT_INDEXED
        GEOMETRY_CUBE_VERTEX_INDEX
        GEOMETRY_CUBE_NORMAL_INDEX
    End Enum

    ''' <summary>Format versions of a saved cube (ModelTableCollection.LoadTable/LoadRows); the numbers are read off the names.</summary>
    Friend Enum SaveFormat
        Version67 = 67
        Version79 = 79
        Version80 = 80
    End Enum

End Class
