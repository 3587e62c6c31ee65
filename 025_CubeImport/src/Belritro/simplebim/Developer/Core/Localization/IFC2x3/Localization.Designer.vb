' The IFC2x3 localization strings DataCubeImporter.TablesAndRows.vb reads (Core.Localization.IFC2x3.Localization).
' No .resx came with the part: each string is plain wording made from its name.
Option Strict On
Option Explicit On

Namespace Belritro.simplebim.Developer.Core.Localization.IFC2x3

    Friend Class Localization

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Belritro.simplebim.Developer.Core.Localization.IFC2x3.Localization", GetType(Localization).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property DravarexMissingClass() As String
            Get
                Return ResourceManager.GetString("DravarexMissingClass")
            End Get
        End Property

        Friend Shared ReadOnly Property GlobalId() As String
            Get
                Return ResourceManager.GetString("GlobalId")
            End Get
        End Property

        Friend Shared ReadOnly Property IfcAggregate() As String
            Get
                Return ResourceManager.GetString("IfcAggregate")
            End Get
        End Property

        Friend Shared ReadOnly Property IfcBuildingElement() As String
            Get
                Return ResourceManager.GetString("IfcBuildingElement")
            End Get
        End Property

        Friend Shared ReadOnly Property IfcFeatureElement() As String
            Get
                Return ResourceManager.GetString("IfcFeatureElement")
            End Get
        End Property

        Friend Shared ReadOnly Property IfcOpeningElement() As String
            Get
                Return ResourceManager.GetString("IfcOpeningElement")
            End Get
        End Property

        Friend Shared ReadOnly Property IfcShapeRepresentation() As String
            Get
                Return ResourceManager.GetString("IfcShapeRepresentation")
            End Get
        End Property

        Friend Shared ReadOnly Property IfcWall() As String
            Get
                Return ResourceManager.GetString("IfcWall")
            End Get
        End Property

        Friend Shared ReadOnly Property IsDecomposedBy() As String
            Get
                Return ResourceManager.GetString("IsDecomposedBy")
            End Get
        End Property

        Friend Shared ReadOnly Property RelatedObjects() As String
            Get
                Return ResourceManager.GetString("RelatedObjects")
            End Get
        End Property

        Friend Shared ReadOnly Property WarningEmptyPoint() As String
            Get
                Return ResourceManager.GetString("WarningEmptyPoint")
            End Get
        End Property

        Friend Shared ReadOnly Property http___www_fzk_de_iai_projekte_vapro_definitions_1_0__1_0_UO_Type_constant___Opening() As String
            Get
                Return ResourceManager.GetString("http___www_fzk_de_iai_projekte_vapro_definitions_1_0__1_0_UO_Type_constant___Opening")
            End Get
        End Property

        Friend Shared ReadOnly Property http___www_fzk_de_iai_projekte_vapro_definitions_1_0__1_0_UO_Type_constant___Representa() As String
            Get
                Return ResourceManager.GetString("http___www_fzk_de_iai_projekte_vapro_definitions_1_0__1_0_UO_Type_constant___Representa")
            End Get
        End Property

    End Class

End Namespace
