Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries

Namespace simplebim.Developer.Core.Modules.IFC4Layers


    ''' <summary>
    ''' Represents the functionality to apply the IFC natural language layer to a model.
    ''' </summary>
    Public NotInheritable Class IFCNaturalLanguageLayer

        Implements ILayerModule



        ''' <summary>
        ''' Returns the Guid of this layer.
        ''' </summary>
        ReadOnly Property Guid As System.Guid Implements ILayerModule.Guid
            Get
                ' This is a fixed literal, so every instance and every call reports the same Guid.
                Return New Guid("dbb66b8d-0d14-4582-8dfc-e6d6b31ecc98")
            End Get
        End Property

        ''' <summary>
        ''' Returns the name of this layer.
        ''' </summary>
        ReadOnly Property Name As String Implements ILayerModule.Name
            Get
                Return "IFC4 Natural Language Layer"
            End Get
        End Property

        ''' <summary>
        ''' Returns the description of this layer.
        ''' </summary>
        ReadOnly Property Description As String Implements ILayerModule.Description
            Get
                Return "Applies the 'IFC4 Natural Language Layer' to a model"
            End Get
        End Property

        ''' <summary>
        ''' Returns false, if the layer is not available to be applied to a model.
        ''' </summary>
        ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns an image representing this layer.
        ''' </summary>
        ReadOnly Property Image As Bitmap Implements ILayerModule.Image
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Processes the model.
        ''' </summary>
        Public Sub Process(ByVal model As Model) Implements ILayerModule.Process

            ' Get IFC4 based classifications.
            Dim uniqueIfcIdentity As IdentityBase = Nothing
            ' The IFC4 classification is looked up from the model. The benchmark classification is
            ' looked up from the model's cube.
            Dim ifcClassification As SemanticClassification = Libraries.DC.Classifications.GetClassificationIdentity("IFC4", model)
            Dim excludeClassification As SemanticClassification = Libraries.DC.Classifications.GetClassificationIdentity("Belritro.simplebim.Entity.Benchmark", model.Cube)

            ' Iterate through tables.
            For Each table As Table In model.Tables

                ' Exclude table if it is not a direct semantic identity.
                If Not (TypeOf table.Identities.SourceIdentity Is SemanticIdentity) OrElse Not table.Classifications.Contains(ifcClassification) Then
                    Continue For
                End If

                ' Add natural language entity identity to table.
                Dim ifcNaturalLanguageIdentity As IdentityBase = Libraries.IFC4.Identities.GetNaturalLanguageEntityIdentity(table.Name, model.Cube)
                ' Every table that passes the filter gets an entity identity derived from its
                ' table name, before any of its columns are examined.
                table.Identities.Add(ifcNaturalLanguageIdentity)

                ' Iterate through column of table.
                Dim ifcColumn As ColumnBase
                For Each ifcColumn In table.Columns

                    ' Exclude column if it is not an IFC attribute.
                    If Not ifcColumn.Classifications.Contains(ifcClassification) OrElse ifcColumn.Classifications.Contains(excludeClassification.Key) Then
                        Continue For
                    End If

                    ' Add natural language attribute idenity to column.
                    Dim ifcNaturalLanguageAttributeIdentity As IdentityBase = Nothing
                    ' IFC4 is tried before IFC2x3, so a column that resolves under both versions
                    ' always gets the identity built from its IFC4 match.
                    If Libraries.IFC4.Identities.TryGetIfcIdentity(ifcColumn, IFC4.IfcVersion.IFC4, uniqueIfcIdentity) Then
                        ifcNaturalLanguageAttributeIdentity = Libraries.IFC4.Identities.GetNaturalLanguageAttributeIdentity(table.Name, uniqueIfcIdentity, model.Cube)
                    ElseIf Libraries.IFC4.Identities.TryGetIfcIdentity(ifcColumn, IFC4.IfcVersion.IFC2x3, uniqueIfcIdentity) Then
                        ifcNaturalLanguageAttributeIdentity = Libraries.IFC4.Identities.GetNaturalLanguageAttributeIdentity(table.Name, uniqueIfcIdentity, model.Cube)
                    Else
                        ' When the column resolves under neither IFC version, the attribute
                        ' identity is built from the column name instead.
                        ifcNaturalLanguageAttributeIdentity = Libraries.IFC4.Identities.GetNaturalLanguageAttributeIdentity(table.Name, ifcColumn.Name, model.Cube)
                    End If

                    ' Add indentity to column.
                    ifcColumn.Identities.Add(ifcNaturalLanguageAttributeIdentity)

                Next

            Next ' Each table As Table In model.Tables 

        End Sub

    End Class


    ''' <summary>
    ''' Represents the functionality to apply the IFC STEP open layer to a model.
    ''' </summary>
    Public NotInheritable Class IFCOpenLayer

        Implements ILayerModule



        ''' <summary>
        ''' Initializes a new instance of IFCOpenLayer.
        ''' </summary>
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Returns the Guid of this layer.
        ''' </summary>
        Public ReadOnly Property Guid As System.Guid Implements ILayerModule.Guid
            Get
                ' This is a fixed literal, so every instance and every call reports the same Guid.
                Return New Guid("0468ede7-20bd-4fd5-a046-c4efe84f4eab")
            End Get
        End Property


        ''' <summary>
        ''' Returns false, if the layer is not available to be applied to a model.
        ''' </summary>
        Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns the name of the layer.
        ''' </summary>
        Public ReadOnly Property Name As String Implements ILayerModule.Name
            Get
                Return "IFC4 STEP Open Layer"
            End Get
        End Property

        ''' <summary>
        ''' Returns the description of the layer.
        ''' </summary>
        Public ReadOnly Property Description As String Implements ILayerModule.Description
            Get
                Return "Applies the 'IFC4 STEP Open Layer' to a model."
            End Get
        End Property

        ''' <summary>
        ''' Returns null. This layer has no image.
        ''' </summary>
        Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
            Get
                ' Return a image.
                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' Processes the layer.
        ''' </summary>
        Public Sub Process(ByVal model As DataModel.Model) Implements ILayerModule.Process

            ' Get classifications and identities.
            Dim ifcCommonSubtypingClassificationIdentity As ClassificationBase = model.Cube.Classifications(Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcCommonSubtyping"))
            Dim excludeSemanticClassificationIdentity As ClassificationBase = model.Cube.Classifications(Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcExcludeSemantics"))
            Dim semanticIdentityType As IdentityBase = model.Cube.Identities("IfcSemanticIdentity")
            Dim semanticIdentity As IdentityBase = model.Cube.Identities("IfcSemanticIdentity")
            Dim primaryKeyIdentity As IdentityBase = model.Cube.Identities("IfcPrimaryKeyIdentity")

            Dim recommendedPrimaryKeyIdentity As IdentityBase = Libraries.DC.Identities.GetIdentity("IfcRecommendedPrimaryKeyIdentity", model)

            ' Conversion waits until the loop over model.Tables has finished, so the table
            ' collection is never changed while it is being enumerated.
            Dim excludeTables As New List(Of Table)

            ' -----------------------------------------------------------------------------------------
            ' Collect tables to convert.
            ' -----------------------------------------------------------------------------------------
            For Each table As Table In model.Tables

                ' A table qualifies if it meets any one of four tests: it has the common subtyping
                ' classification, it has the semantic identity, it has the exclude semantics
                ' classification, or it has the recommended primary key identity.
                If table.Classifications.Contains(ifcCommonSubtypingClassificationIdentity.Key) OrElse table.Identities.Contains(semanticIdentity.Key) OrElse table.Classifications.Contains(excludeSemanticClassificationIdentity.Key) OrElse table.Identities.Contains(recommendedPrimaryKeyIdentity) Then

                    ' Tables that are already full access are never added to the list, so
                    ' ConvertToFullAccess is only called on tables that are not yet converted.
                    If TypeOf table Is FullAccessTable Then
                        Continue For
                    End If

                    excludeTables.Add(table)

                End If

            Next

            ' -----------------------------------------------------------------------------------------
            ' Convert tables to full access table.
            ' -----------------------------------------------------------------------------------------
            For Each table As Table In excludeTables

                ' Tables are converted in the order they appeared in model.Tables.
                model.Tables.ConvertToFullAccess(table)

            Next

        End Sub

    End Class

End Namespace
