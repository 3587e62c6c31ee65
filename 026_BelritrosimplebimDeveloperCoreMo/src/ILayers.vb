Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries

''' <summary>
''' Defines the 'By Name Layer' for IFC2x3.
''' </summary>
Public NotInheritable Class OpenLayer
    Implements ILayerModule

    ''' <summary>Gets the identification of the layer.</summary>
    Public ReadOnly Property [Guid] As Guid Implements [ILayerModule].[Guid]
        Get
            ' A fixed literal, so every call returns the same layer identification.
            Return New Guid("AF26EAA8-6AEA-44e7-85F2-7CE61EC085BD")
        End Get
    End Property

    ''' <summary>Gets whether this layer should be enabled upon creating a new cube.</summary>
    ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
        Get
            Return True
        End Get
    End Property

    ''' <summary>Gets the name of the layer.</summary>
    Public ReadOnly Property Name As String Implements ILayerModule.Name
        Get
            Return "Open"
        End Get
    End Property

    ''' <summary>Gets the description of the layer.</summary>
    Public ReadOnly Property Description As String Implements [ILayerModule].Description
        Get
            Return "This layer incorporates Tables that are not classified in IFC."
        End Get
    End Property

    ''' <summary>Gets the image of the layer.</summary>
    Public ReadOnly Property Image As Drawing.Bitmap Implements ILayerModule.Image
        Get
            ' This layer has no image.
            Return Nothing
        End Get
    End Property

    ''' <summary>Processes the connector readers.</summary>
    Public Sub Process(model As DataModel.Model) Implements [ILayerModule].Process

        'Main clasification for IFC Layation
        Dim entityClassification As ClassificationBase = model.Cube.Classifications.Item(IFC2x3.Classifications.GetInheritanceHierarchyKey("entity"))
        Dim columnIdentity As IdentityBase = model.Cube.Identities.Item(IFC2x3.Identities.GetEntityIdentityKey("Column"))
        Dim iaiIdentity As IdentityBase = model.Cube.Identities.Item(IFC2x3.Identities.GetEntityIdentityKey("IAIProperties"))
        Dim tableIdentity As IdentityBase = CType(DC.Identities.GetIdentity("Table", model), IdentityBase)

        ' Tables are collected first and converted in a separate loop. Any change the
        ' conversion makes to model.Tables then cannot disturb the For Each over it.
        Dim openTables As New List(Of Table)
        For Each table As Table In model.Tables
            ' A table goes on only if it carries at least one of these four marks: the entity
            ' classification, the IAI identity, the Column identity or the Table identity.
            ' Tables with none of them are skipped.
            If (Not table.Classifications.Contains(entityClassification.Key) AndAlso Not table.Identities.Contains(iaiIdentity.Key) AndAlso Not table.Identities.Contains(columnIdentity.Key) AndAlso Not table.Identities.Contains(tableIdentity)) Then Continue For

            ' A table that is already a FullAccessTable needs no conversion, so it is left as
            ' it is.
            If (TypeOf table Is FullAccessTable) Then Continue For 'Keep IDEA tables...

            openTables.Add(table)

        Next

        ' Every table in this list passed both filters, so each one is converted exactly once.
        For Each table As Table In openTables
            model.Tables.ConvertToFullAccess(table)
        Next

    End Sub

End Class

''' <summary>
''' Defines the 'by plain name' naming layer.
''' </summary>
Public NotInheritable Class PlainLayer
    Implements ILayerModule

    ''' <summary>Gets the identification of the layer.</summary>
    Public ReadOnly Property Guid As Guid Implements ILayerModule.Guid
        Get
            Return New Guid("6F17AF5E-C1C9-4696-BE5E-D2AF7502438A")
        End Get
    End Property

    ''' <summary>Gets the name of the layer.</summary>
    Public ReadOnly Property Name As String Implements ILayerModule.Name
        Get
            Return "Plain"
        End Get
    End Property

    ''' <summary>Gets the description of the layer.</summary>
    Public ReadOnly Property Description As String Implements ILayerModule.Description
        Get
            Return "This layer incorporates Tables that are 'IFC' classified precisely as defined." + vbCrLf +
                   "Table and attribute identification follows plain names."
        End Get
    End Property

    ''' <summary>Gets whether this layer should be enabled upon creating a new cube.</summary>
    ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
        Get
            Return True
        End Get
    End Property

    ''' <summary>Gets the image of the layer.</summary>
    Public ReadOnly Property Image As Drawing.Bitmap Implements ILayerModule.Image
        Get
            ' The plain layer shows the IFC_16 resource as its image.
            Return My.Resources.IFC_16
        End Get
    End Property

    ''' <summary>
    ''' Starts the naming layer process.
    ''' </summary>
    Public Sub Process(model As DataModel.Model) Implements ILayerModule.Process
        ' Definition of IFC Source and class:
        Dim tableSource As IdentificationSource = IFC2x3.Identities.GetIAIIdenitificationSource(model)
        Dim tableClassification As SemanticClassification = DC.Classifications.GetClassificationIdentity("entity", model)
        ' Labelling Tables and Columns with Plain Name:
        For Each table As Table In model.Tables
            ' Skipping System Tables
            If (TypeOf table.Identities.SourceIdentity Is SemanticIdentity AndAlso CType(table.Identities.SourceIdentity, SemanticIdentity).Source Is tableSource) Then
                ' Labelling Tables
                Dim plainTableIdentity = IFC2x3.Identities.GetPlainEntityIdentity(table.Name, model)
                ' The plain identity is derived from the table name alone.
                table.Identities.Add(plainTableIdentity)
                ' Labelling Attributes as plain if not Table:
                For Each column In table.Columns
                    ' Columns classified as entity are skipped, so only non-entity columns get
                    ' a plain attribute identity.
                    If (Not column.Classifications.Contains(tableClassification.Key)) Then
                        ' The identity depends on both names, so equal column names in
                        ' different tables stay distinct.
                        Dim plainColumnIdentity = IFC2x3.Identities.GetPlainAttributeIdentity(table.Name, column.Name, model)
                        column.Identities.Add(plainColumnIdentity)
                    End If
                Next
            End If
        Next
    End Sub

End Class
