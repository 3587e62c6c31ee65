' Missing from the first commit: the names BasicObjectColorsLayer reads and no file declares. Each
' entity's ModelView.MvdEntitySet is the bare IFC2x3 entity name (handed to GetEntityIdentityKey);
' the classification-reference names (handed to GetInheritanceHierarchyKey) are the layer or
' attribute names their own names carry. Nested, so that no other file of the part sees them.
Partial Public NotInheritable Class BasicObjectColorsLayer

    ''' <summary>
    ''' Each value is the part of its constant's name after "IfcClassificationReference_", kept in
    ''' upper case with its underscores. The prefix keeps these constants apart from the nested
    ''' class IfcClassificationReference further down.
    ''' </summary>
    Private Const IfcClassificationReference_FORMS As String = "FORMS"
    Private Const IfcClassificationReference_VERT_PARTS As String = "VERT_PARTS"
    Private Const IfcClassificationReference_GEAR_CONN1 As String = "GEAR_CONN1"
    Private Const IfcClassificationReference_MISC_LCP As String = "MISC_LCP"
    Private Const IfcClassificationReference_OBSTRUCTIONS_CONNS As String = "OBSTRUCTIONS_CONNS"

    ''' <summary>The names of the appearances AddDefaultAppearance3Ds registers.</summary>
    Private Sub InitializeColorNames()
        ' Appends the thirteen appearance names in the order written: steel first, then concrete,
        ' then the misc names, then LIGHTPINK_50. Nothing here clears ColorNames first.
        ColorNames.AddRange({STEEL_LIGHTSTEELBLUE, STEEL_LAWNGREEN, STEEL_PERU, CONCRETE_LIGHTSTEELBLUE, CONCRETE_PEACHPUFF,
                             CONCRETE_CORNSILK, CONCRETE_MOCCASIN, MISC_LIGHTSKYBLUE_25, MISC_LIGHTSKYBLUE_100, MISC_WHEAT,
                             MISC_SEAGREEN, MISC_LIGHTGREY, LIGHTPINK_50})
    End Sub

    ''' <summary>
    ''' Unlike the entity classes that follow, this one has no MvdEntitySet. Its ModelView holds
    ''' four attribute names, each the text after "Att_" in its constant's name.
    ''' </summary>
    Private NotInheritable Class IfcClassificationReference
        Friend NotInheritable Class ModelView
            Public Const Att_ObjectType As String = "ObjectType"
            Public Const Att_ProductType As String = "ProductType"
            Public Const Att_TypeName As String = "TypeName"
            Public Const Att_ShortName As String = "ShortName"
        End Class
    End Class

    ''' <summary>
    ''' From here on every entity class has the same two-level shape, a Private outer class with a
    ''' Friend ModelView holding one constant. They run in alphabetical order from IfcAnnotation to
    ''' IfcTree. Because they are nested and Private, none is reachable outside
    ''' BasicObjectColorsLayer, whatever the inner Friend and Public modifiers say.
    ''' </summary>
    Private NotInheritable Class IfcAnnotation
        Friend NotInheritable Class ModelView
            ''' <summary>
            ''' As a Const, this text is put in at compile time wherever it is read, so changing it
            ''' needs a rebuild of the code that reads it.
            ''' </summary>
            Public Const MvdEntitySet As String = "IfcAnnotation"
        End Class
    End Class

    Private NotInheritable Class IfcBeam
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcBeam"
        End Class
    End Class

    ''' <summary>
    ''' IfcBuildingElement, like IfcProduct below, is an abstract supertype in the IFC2x3 schema
    ''' rather than a concrete entity. The constant holds only its name, and nothing in this file
    ''' ties it to its subtypes.
    ''' </summary>
    Private NotInheritable Class IfcBuildingElement
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcBuildingElement"
        End Class
    End Class

    Private NotInheritable Class IfcBuildingStorey
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcBuildingStorey"
        End Class
    End Class

    Private NotInheritable Class IfcCivilElement
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcCivilElement"
        End Class
    End Class

    Private NotInheritable Class IfcColumn
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcColumn"
        End Class
    End Class

    Private NotInheritable Class IfcCovering
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcCovering"
        End Class
    End Class

    Private NotInheritable Class IfcCurtainWall
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcCurtainWall"
        End Class
    End Class

    Private NotInheritable Class IfcEarthworksCut
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcEarthworksCut"
        End Class
    End Class

    Private NotInheritable Class IfcFooting
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcFooting"
        End Class
    End Class

    Private NotInheritable Class IfcGroundSurface
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcGroundSurface"
        End Class
    End Class

    Private NotInheritable Class IfcKerb
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcKerb"
        End Class
    End Class

    Private NotInheritable Class IfcMember
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcMember"
        End Class
    End Class

    Private NotInheritable Class IfcPavement
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcPavement"
        End Class
    End Class

    Private NotInheritable Class IfcPile
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcPile"
        End Class
    End Class

    Private NotInheritable Class IfcPipeFitting
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcPipeFitting"
        End Class
    End Class

    Private NotInheritable Class IfcPipeSegment
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcPipeSegment"
        End Class
    End Class

    Private NotInheritable Class IfcProduct
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcProduct"
        End Class
    End Class

    Private NotInheritable Class IfcSite
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcSite"
        End Class
    End Class

    Private NotInheritable Class IfcSlab
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcSlab"
        End Class
    End Class

    Private NotInheritable Class IfcTendonConduit
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcTendonConduit"
        End Class
    End Class

    ''' <summary>
    ''' A new entity class keeps the same shape, so that its name reads as
    ''' IfcX.ModelView.MvdEntitySet like the others.
    ''' </summary>
    Private NotInheritable Class IfcTree
        Friend NotInheritable Class ModelView
            Public Const MvdEntitySet As String = "IfcTree"
        End Class
    End Class

End Class
