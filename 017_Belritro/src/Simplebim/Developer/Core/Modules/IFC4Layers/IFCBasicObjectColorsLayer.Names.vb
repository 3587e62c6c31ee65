' Missing from the first commit: the table names IFCBasicObjectColorsLayer reads from Tables (the
' Identifier table its Process needs, and the layer tables' source keys it gives appearances by),
' each holding its own name. Nested, so that part 013's IFC4 Tables stays what the other files of
' this namespace see.
Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    Partial Public NotInheritable Class IFCBasicObjectColorsLayer

        Friend NotInheritable Class Tables

            Private Sub New()
            End Sub

            Public Const Identifier As String = "Identifier"
            Public Const AreasY As String = "AreasY"
            Public Const CartesianPointsY As String = "CartesianPointsY"
            Public Const CoveringsY As String = "CoveringsY"
            Public Const CurvesY As String = "CurvesY"
            Public Const DocumentsY As String = "DocumentsY"
            Public Const EdgesY As String = "EdgesY"
            Public Const EntriesY As String = "EntriesY"
            Public Const EntryTypesY As String = "EntryTypesY"
            Public Const FacesY As String = "FacesY"
            Public Const FacetsY As String = "FacetsY"
            Public Const FamilyTypesY As String = "FamilyTypesY"
            Public Const FeaturesY As String = "FeaturesY"
            Public Const FinishesY As String = "FinishesY"
            Public Const GroupsY As String = "GroupsY"
            Public Const MappedItemsY As String = "MappedItemsY"
            Public Const PointsY As String = "PointsY"
            Public Const ProjectsY As String = "ProjectsY"
            Public Const RoomsY As String = "RoomsY"
            Public Const SpacesY As String = "SpacesY"
            Public Const StoreY As String = "StoreY"
            Public Const StoreysY As String = "StoreysY"
            Public Const SurfacesY As String = "SurfacesY"
            Public Const VerticesY As String = "VerticesY"
            Public Const ZonesY As String = "ZonesY"

        End Class

    End Class

End Namespace
