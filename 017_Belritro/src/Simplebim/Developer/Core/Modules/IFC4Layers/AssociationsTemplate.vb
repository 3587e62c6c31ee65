' Adds material information to element rows of a data cube model by following IFC
' material-association relationship rows. Apply and CreateAll run the same two passes in a fixed
' order. The first pass handles tables that are themselves material associations, using each row
' as both association and entity. The second pass handles tables classified as material
' associations: it follows their relating-material reference column and treats each referenced row
' as the association for the classified row. Both passes call CreateMaterialAssociations, which
' writes profile names for profile-bearing tables and otherwise hands each related material row to
' CopyMaterialAttributes. That method collects names or a summed layer thickness through the
' TryGet helpers and stores them in flat material columns that GetMaterialColumn creates when
' needed; a cell that already holds a value is kept and the duplicate is reported instead of
' written.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
    ''' <summary>
    ''' Template module whose metadata properties all return constants, so every instance reports
    ''' the same identity, name, description and change flags; the work happens in Apply.
    ''' </summary>
    Public Class AssociationsTemplate
        Implements ITemplateModule

        Private Semantics As SemanticClassification

        Public Sub New()


        End Sub

        Public ReadOnly Property Guid As Guid Implements ITemplateModule.Guid
            Get
                ' A new Guid is built from the same literal on every read, so all instances and
                ' all calls return equal values.
                Return New Guid("3E5A748F-9F54-43CE-8784-2F7723C29E91")
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ITemplateModule.Name
            Get
                Return "Materials from material association"
            End Get
        End Property

        Public ReadOnly Property Description As String Implements ITemplateModule.Description
            Get
                Return "The module adds information about the materials used in an element based on their association with material definitions."
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements ITemplateModule.Enabled
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Image As Bitmap Implements ITemplateModule.Image
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Runs the direct pass before the all pass, both against the view's underlying model, and
        ''' changes the view itself in no way; this agrees with ModelChanged returning True and
        ''' ModelViewChanged returning False.
        ''' </summary>
        Public Sub Apply(modelView As ModelView) Implements ITemplateModule.Apply


            Call CreateDirectAssociations(modelView.Model)

            Call CreateAllAssociations(modelView.Model)

        End Sub

        ''' <summary>
        ''' Same two passes as Apply, in the same order, for callers inside the assembly that hold a
        ''' Model without a view.
        ''' </summary>
        Friend Sub CreateAll(o As Model)


            Call CreateDirectAssociations(o)

            Call CreateAllAssociations(o)

        End Sub

        Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
            Get
                Return True
            End Get
        End Property


        Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule.ModelViewChanged
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule.ReferenceGeometryChanged
            Get
                Return False
            End Get
        End Property


        ''' <summary>
        ''' First pass, over tables that either carry the material-association classification or
        ''' carry the relationship identity. Each of their rows is processed as its own association
        ''' and entity, with non-type column keys.
        ''' </summary>
        Private Sub CreateDirectAssociations(o As Model)


            Dim ClassificationKeyHierarchy As String
            Dim ClassificationKey As ClassificationKey
            Dim RelId As SemanticIdentity

            ' The classification is found through its inheritance-hierarchy key and not its bare
            ' name, so the lookup goes through the cube's classification collection by that key.
            ClassificationKeyHierarchy = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcRelAssociatesMaterial")

            ClassificationKey = o.Cube.Classifications.Item(ClassificationKeyHierarchy).Key

            ' The identity is cast with DirectCast, so an identity of any other type than
            ' SemanticIdentity raises an InvalidCastException here instead of being skipped.
            RelId = DirectCast(o.Cube.Identities.Item(""), SemanticIdentity)

            For Each t As Table In o.Tables

                ' Empty tables are skipped before the classification and identity tests, so they
                ' never reach the row loop.
                If t.IsEmpty = False Then

                    ' OrElse means a table that matches the classification is accepted without
                    ' checking the identity.
                    If t.Classifications.Contains(ClassificationKey) OrElse t.Identities.Contains(RelId.Key) Then

                        For Each r As Row In t.Rows

                            ' The row is passed as both association and entity, and ForType is
                            ' False, so columns are created or reused under the non-type keys.
                            Call CreateMaterialAssociations(r, r, False)

                        Next

                    End If

                End If

            Next

        End Sub


        ''' <summary>
        ''' Second pass, over tables classified as material associations. For each row it reads the
        ''' relating-material reference list and processes every referenced row as the association
        ''' for that row, with type column keys.
        ''' </summary>
        Private Sub CreateAllAssociations(o As Model)


            Dim ClassificationKeyHierarchy As String
            Dim ClassificationKey As ClassificationKey

            Dim MaterialAssociationKey As String


            ClassificationKeyHierarchy = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcRelAssociatesMaterial")


            ClassificationKey = o.Cube.Classifications.Item(ClassificationKeyHierarchy).Key


            ' Key of the jump-attribute column that holds the relating-material references on
            ' association tables; looked up once and reused for every table.
            MaterialAssociationKey = Libraries.IFC4.Identities.GetJumpAttributeIdentityKey("IfcRelAssociatesMaterial", "RelatingMaterial")

            Call Libraries.IFC4.Identities.GetJumpAttributeIdentityKey("IfcMaterialLayerSetUsage", "")


            For Each t As Table In o.Tables

                ' Unlike the first pass, empty tables are not filtered here; a table without the
                ' reference column or without values in it is dropped by the next check.
                If t.Classifications.Contains(ClassificationKey) = True Then

                    Dim c As ColumnBase = t.Columns.Item(MaterialAssociationKey)

                    ' Both conditions are needed: the column may be absent from a classified
                    ' table, and a present column may hold no values at all.
                    If c IsNot Nothing AndAlso c.HasValues Then

                        For Each r As Row In t.Rows

                            ' The cell value is cast straight to a reference list; an empty value
                            ' gives Nothing, which the next check skips.
                            Dim ReferenceCellValue As DataModel.CellValues.ReferenceValueList = DirectCast(r.Cells.Item(c.Key).Value, DataModel.CellValues.ReferenceValueList)

                            If ReferenceCellValue IsNot Nothing Then

                                For Each v As ReferenceValue In ReferenceCellValue
                                    ' Each reference is resolved by its table key and then its row
                                    ' key within the same model that is being iterated.
                                    Dim AssociationRow As Row = o.Tables.Item(v.TableKey).Rows.Item(v.RowKey)

                                    ' The referenced row is the association and the classified row
                                    ' is the entity, with ForType True so type column keys are
                                    ' used.
                                    Call CreateMaterialAssociations(AssociationRow, r, True)


                                Next
                            End If

                        Next

                    End If

                End If

            Next


        End Sub


        ''' <summary>
        ''' Walks the rows the association references and writes data onto Entity. ForType picks the
        ''' type or non-type column key family. A related row whose table matches the profile test
        ''' is used only when the entity table is profile-bearing; otherwise the else branch hands
        ''' it to CopyMaterialAttributes.
        ''' </summary>
        Private Sub CreateMaterialAssociations(Association As Row, Entity As Row, ForType As Boolean)

            Dim Rows As RowCollection = Nothing
            Dim c As ColumnBase = Nothing
            Dim ColumnKey As String = String.Empty
            Dim Identity As IdentityBase

            Dim EntityTable As Table = Entity.Table
            Dim EntityModel As Model = EntityTable.Model
            ' Computed once per call, because it decides both whether a profile column is prepared
            ' here and whether the profile branch in the loop can run.
            Dim IsProfile As Boolean = HasProfileIdentities(EntityTable)

            ' The profile column is created or reused before the loop so that c is always set
            ' whenever the profile branch below reads c.Key; that branch requires IsProfile, which
            ' guarantees it.
            If IsProfile Then

                If ForType Then
                    ColumnKey = Libraries.IFC4.Identities.GetFlatProfileIdentityKeyForType("")
                    If Not EntityTable.Columns.Contains(ColumnKey) Then
                        Identity = Libraries.IFC4.Identities.GetFlatProfileIdentityForType(EntityTable.Name, "", EntityModel.Cube)
                        ' A new column is a string column with Unique aggregation, built from the
                        ' type-variant identity and the entity table's name.
                        c = DirectCast(EntityTable.Columns.Add(Identity, ColumnType.String, AggregationType.Unique), StringColumn)
                    Else
                        c = DirectCast(EntityTable.Columns.Item(ColumnKey), StringColumn)
                    End If
                Else
                    ColumnKey = Libraries.IFC4.Identities.GetFlatProfileIdentityKey("")
                    If EntityTable.Columns.Contains(ColumnKey) Then
                        c = DirectCast(EntityTable.Columns.Item(ColumnKey), StringColumn)
                    Else
                        Identity = Libraries.IFC4.Identities.GetFlatProfileIdentity(EntityTable.Name, "", EntityModel.Cube)
                        c = DirectCast(EntityTable.Columns.Add(Identity, ColumnType.String, AggregationType.Unique), StringColumn)
                    End If
                End If

            End If

            ' An association with no referenced rows writes nothing and creates no material
            ' columns, though a profile column may already have been added above.
            If Association.Helper.TryGetReferencedRows("", Rows) Then

                For Each Related As Row In Rows

                    Dim RelatedName As String = String.Empty
                    Related.Helper.TryGetString("", RelatedName)

                    ' The two identity tests are evaluated in order, so a related table that
                    ' passes the first test while IsProfile is True never reaches the material
                    ' branch.
                    If IsProfile AndAlso Related.Table.Identities.Contains("") Then

                        Dim Profile As Row = Nothing
                        Dim ProfileName As String = String.Empty

                        If Related.Helper.TryGetReferencedRow("", Profile) Then
                            If TryGetProfileName(Profile, ProfileName) Then
                                ' The first profile name found for an entity is kept; any later
                                ' one for the same entity and column is reported as a warning and
                                ' not written.
                                If Entity.Cells.Contains(c.Key) Then
                                    Call Application.ReportWarning(String.Format("", ProfileName))
                                Else
                                    Entity.Cells.Add(c.Key, ProfileName)
                                End If
                            End If
                        End If

                    ElseIf Related.Table.Identities.Contains("") Then

                        Dim Material As Row = Nothing

                        If Related.Helper.TryGetReferencedRow("", Material) Then
                            ' Material rows are handed on with the same entity, ForType flag and
                            ' model, so all material columns land on the entity's own table.
                            Call CopyMaterialAttributes(Entity, Material, ForType, EntityModel)
                        End If

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' KeyString is changed only on success, so on False the caller's value is left as it was.
        ''' </summary>
        Private Function TryGetProfileName(Profile As Row, ByRef KeyString As String) As Boolean

            Dim Value As String = String.Empty

            If Profile.Helper.TryGetString("", Value) Then
                KeyString = Value
                Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' True when the table carries any one of three identities; OrElse stops at the first
        ''' match.
        ''' </summary>
        Private Function HasProfileIdentities(t As Table) As Boolean

            Return t.Identities.Contains("") OrElse t.Identities.Contains("") OrElse t.Identities.Contains("")

        End Function

        ''' <summary>
        ''' Dispatches on the identity of the material row's table through an ElseIf chain, so for
        ''' each material row only the first matching branch runs. Every branch follows the same
        ''' pattern: collect a value, get or create the target column through GetMaterialColumn, and
        ''' write the cell only if it is empty, otherwise report a warning. KeyString starts empty
        ''' on every call, so the name helpers that append to it begin from nothing.
        ''' </summary>
        Private Sub CopyMaterialAttributes(ByRef Entity As Row, Material As Row, ForType As Boolean, EntityModel As Model)

            Dim KeyString As String = String.Empty
            Dim Thickness As Double
            Dim c As ColumnBase = Nothing

            Dim MaterialTable As Table = Material.Table

            If MaterialTable.Identities.Contains("") Then

                ' The set name is written before the usage names and thickness, so it goes into
                ' its own column even when the name or thickness lookups fail.
                Call AddLayerSetName(Entity, Material, ForType, EntityModel)

                If TryGetLayerSetUsageNames(Material, KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

                ' Thickness is handled separately from the names, so an entity can receive names
                ' without a thickness, for example when the layer thicknesses sum to zero.
                If TryGetLayerSetUsageThickness(Material, EntityModel, Thickness) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        ' The summed thickness is stored as a MeasureValue and not as text, so it
                        ' is kept as a numeric measure value.
                        Entity.Cells.Add(c.Key, New MeasureValue(Thickness))
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & Thickness.ToString())
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                Call AddProfileSetName(Entity, Material, ForType, EntityModel)

                If TryGetProfileSetUsageNames(Material, KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                Call AddProfileSetName(Entity, Material, ForType, EntityModel)

                If TryGetProfileSetUsageNames(Material, KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                If TryGetProfileSetNames(Material, EntityModel, KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                If TryGetConstituentSetNames(Material, EntityModel, KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                If TryGetLayerSetNames(Material, EntityModel, KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                If TryGetLayerMaterialName(Material, EntityModel, KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                If TryGetLayerMaterialName(Material, EntityModel, KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                If TryGetMaterialListNames(Material, EntityModel, KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                Dim Constituent As Row = Nothing

                ' AndAlso ensures the name is read only when the referenced row exists; if either
                ' step fails, no column is created for this entity.
                If Material.Helper.TryGetReferencedRow("", Constituent) AndAlso Constituent.Helper.TryGetString("", KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                Dim ProfileMaterial As Row = Nothing

                ' Same two-step lookup as the constituent branch: a referenced row first, then a
                ' string on that row, with no column touched if either is missing.
                If Material.Helper.TryGetReferencedRow("", ProfileMaterial) AndAlso ProfileMaterial.Helper.TryGetString("", KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") Then

                Dim ProfileMaterial As Row = Nothing

                If Material.Helper.TryGetReferencedRow("", ProfileMaterial) AndAlso ProfileMaterial.Helper.TryGetString("", KeyString) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, KeyString)
                    Else
                        Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                    End If
                End If

            ElseIf MaterialTable.Identities.Contains("") AndAlso Material.Helper.TryGetString("", KeyString) Then

                c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                If Not Entity.Cells.Contains(c.Key) Then
                    Entity.Cells.Add(c.Key, KeyString)
                Else
                    Call Application.ReportWarning("Error Already Exists T_MAT C " & KeyString)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Follows usage to layer set, then to its layers, then to each layer's material, and
        ''' appends each material name. The first name is stored as is; each later one is combined
        ''' with the running text through String.Format with both as arguments. Layers without a
        ''' material or name are skipped. The result is True when Names ends non-empty, which
        ''' includes any text it held on entry.
        ''' </summary>
        Private Function TryGetLayerSetUsageNames(Usage As Row, ByRef Names As String) As Boolean

            Dim LayerSet As Row = Nothing
            Dim Layers As RowCollection = Nothing

            If Usage.Helper.TryGetReferencedRow("", LayerSet) Then
                If LayerSet.Helper.TryGetReferencedRows("", Layers) Then

                    For Each Layer As Row In Layers
                        Dim Material As Row = Nothing
                        If Layer.Helper.TryGetReferencedRow("", Material) Then
                            Dim MaterialName As String = Nothing
                            If Material.Helper.TryGetString("", MaterialName) Then
                                If String.IsNullOrEmpty(Names) Then
                                    Names = MaterialName
                                Else
                                    Names = String.Format("", Names, MaterialName)
                                End If
                            End If
                        End If
                    Next

                End If
            End If

            Return Not String.IsNullOrEmpty(Names)

        End Function

        ''' <summary>
        ''' Same traversal and joining rule as the layer-set usage version, but through a profile
        ''' set and its profiles; profiles without a material or name add nothing.
        ''' </summary>
        Private Function TryGetProfileSetUsageNames(Usage As Row, ByRef Names As String) As Boolean

            Dim ProfileSet As Row = Nothing
            Dim Profiles As RowCollection = Nothing

            If Usage.Helper.TryGetReferencedRow("", ProfileSet) Then
                If ProfileSet.Helper.TryGetReferencedRows("", Profiles) Then

                    For Each Profile As Row In Profiles
                        Dim Material As Row = Nothing
                        If Profile.Helper.TryGetReferencedRow("", Material) Then
                            Dim MaterialName As String = Nothing
                            If Material.Helper.TryGetString("", MaterialName) Then
                                If String.IsNullOrEmpty(Names) Then
                                    Names = MaterialName
                                Else
                                    Names = String.Format("", Names, MaterialName)
                                End If
                            End If
                        End If
                    Next

                End If
            End If

            Return Not String.IsNullOrEmpty(Names)

        End Function

        ''' <summary>
        ''' Sums the thickness measure over all layers of the usage's layer set. Layers without the
        ''' measure add nothing. The result is True only for a positive total, so a zero or negative
        ''' sum writes no cell. Example: layers of 0.1 and 0.2 give 0.3 and True; layers without any
        ''' thickness give 0 and False.
        ''' </summary>
        Private Function TryGetLayerSetUsageThickness(Usage As Row, EntityModel As Model, ByRef Thickness As Double) As Boolean

            Dim LayerSet As Row = Nothing
            Dim Layers As RowCollection = Nothing
            Dim Value As MeasureValue = Nothing
            ' The thickness identity is resolved once before the loop and reused for every layer.
            Dim ThicknessIdentity As IdentityBase = EntityModel.Cube.Identities.Item("")

            ' Reset first so that the value is zero whenever the traversal fails or finds no
            ' layers.
            Thickness = 0

            If Usage.Helper.TryGetReferencedRow("", LayerSet) AndAlso LayerSet.Helper.TryGetReferencedRows("", Layers) Then

                For Each Layer As Row In Layers
                    If Layer.Helper.TryGetMeasureValue(ThicknessIdentity, Value) Then
                        Thickness = Thickness + Value.Value
                    End If
                Next

            End If

            Return Thickness > 0

        End Function

        ''' <summary>
        ''' Same name-joining rule as the usage version, but it starts directly at a layer set row,
        ''' with no usage step in between.
        ''' </summary>
        Private Function TryGetLayerSetNames(LayerSet As Row, EntityModel As Model, ByRef Names As String) As Boolean

            Dim Layers As RowCollection = Nothing

            If LayerSet.Helper.TryGetReferencedRows("", Layers) Then

                For Each Layer As Row In Layers
                    Dim Material As Row = Nothing
                    If Layer.Helper.TryGetReferencedRow("", Material) Then
                        Dim MaterialName As String = Nothing
                        If Material.Helper.TryGetString("", MaterialName) Then
                            If String.IsNullOrEmpty(Names) Then
                                Names = MaterialName
                            Else
                                Names = String.Format("", Names, MaterialName)
                            End If
                        End If
                    End If
                Next

            End If

            Return Not String.IsNullOrEmpty(Names)

        End Function

        ''' <summary>
        ''' Joins the names of the materials referenced by each constituent of the set, using the
        ''' same first-name and String.Format rule; constituents without a material or name are
        ''' skipped.
        ''' </summary>
        Private Function TryGetConstituentSetNames(ConstituentSet As Row, EntityModel As Model, ByRef Names As String) As Boolean

            Dim Constituents As RowCollection = Nothing

            If ConstituentSet.Helper.TryGetReferencedRows("", Constituents) Then

                For Each Constituent As Row In Constituents
                    Dim Material As Row = Nothing
                    If Constituent.Helper.TryGetReferencedRow("", Material) Then
                        Dim MaterialName As String = Nothing
                        If Material.Helper.TryGetString("", MaterialName) Then
                            If String.IsNullOrEmpty(Names) Then
                                Names = MaterialName
                            Else
                                Names = String.Format("", Names, MaterialName)
                            End If
                        End If
                    End If
                Next

            End If

            Return Not String.IsNullOrEmpty(Names)

        End Function

        ''' <summary>
        ''' Joins material names across the profiles of a profile set row, in the order the
        ''' referenced rows are enumerated.
        ''' </summary>
        Private Function TryGetProfileSetNames(ProfileSet As Row, EntityModel As Model, ByRef Names As String) As Boolean

            Dim Profiles As RowCollection = Nothing

            If ProfileSet.Helper.TryGetReferencedRows("", Profiles) Then

                For Each Profile As Row In Profiles
                    Dim Material As Row = Nothing
                    If Profile.Helper.TryGetReferencedRow("", Material) Then
                        Dim MaterialName As String = Nothing
                        If Material.Helper.TryGetString("", MaterialName) Then
                            If String.IsNullOrEmpty(Names) Then
                                Names = MaterialName
                            Else
                                Names = String.Format("", Names, MaterialName)
                            End If
                        End If
                    End If
                Next

            End If

            Return Not String.IsNullOrEmpty(Names)

        End Function

        ''' <summary>
        ''' The list references material rows directly, so each name is read from the referenced row
        ''' itself, with no intermediate layer or profile step.
        ''' </summary>
        Private Function TryGetMaterialListNames(MaterialList As Row, EntityModel As Model, ByRef Names As String) As Boolean

            Dim Materials As RowCollection = Nothing

            If MaterialList.Helper.TryGetReferencedRows("", Materials) Then

                For Each Material As Row In Materials
                    Dim MaterialName As String = Nothing
                    If Material.Helper.TryGetString("", MaterialName) Then
                        If String.IsNullOrEmpty(Names) Then
                            Names = MaterialName
                        Else
                            Names = String.Format("", Names, MaterialName)
                        End If
                    End If
                Next

            End If

            Return Not String.IsNullOrEmpty(Names)

        End Function

        ''' <summary>
        ''' MaterialName is left unchanged when no material row is found; the result depends only on
        ''' its final value, which the caller always passes in empty.
        ''' </summary>
        Private Function TryGetLayerMaterialName(Layer As Row, EntityModel As Model, ByRef MaterialName As String) As Boolean

            Dim Material As Row = Nothing

            If Layer.Helper.TryGetReferencedRow("", Material) Then
                Material.Helper.TryGetString("", MaterialName)
            End If

            Return Not String.IsNullOrEmpty(MaterialName)

        End Function

        ''' <summary>
        ''' Writes the name of the usage's layer set to the entity. If the cell is already filled,
        ''' the existing value is kept and the name goes to the console instead of being reported as
        ''' a warning.
        ''' </summary>
        Private Sub AddLayerSetName(ByRef Entity As Row, ByRef Usage As Row, ForType As Boolean, ByRef EntityModel As Model)

            Dim LayerSet As Row = Nothing
            Dim c As ColumnBase = Nothing

            If Usage.Helper.TryGetReferencedRow("", LayerSet) Then

                Dim LayerSetName As String = Nothing

                If LayerSet.Helper.TryGetString("", LayerSetName) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Not Entity.Cells.Contains(c.Key) Then
                        Entity.Cells.Add(c.Key, LayerSetName)
                    Else
                        Console.WriteLine("Error Already Exists T_MAT C " & LayerSetName)
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Profile-set counterpart of AddLayerSetName. A cell that is already filled is kept and
        ''' the new name is reported through Application.ReportWarning.
        ''' </summary>
        Private Sub AddProfileSetName(ByRef Entity As Row, ByRef Usage As Row, ForType As Boolean, ByRef EntityModel As Model)

            Dim ProfileSet As Row = Nothing
            Dim c As ColumnBase = Nothing

            If Usage.Helper.TryGetReferencedRow("", ProfileSet) Then

                Dim ProfileSetName As String = Nothing

                If ProfileSet.Helper.TryGetString("", ProfileSetName) Then
                    c = GetMaterialColumn(Entity.Table, "", "", ForType, EntityModel)
                    If Entity.Cells.Contains(c.Key) Then
                        Call Application.ReportWarning(String.Format("", ProfileSetName))
                    Else
                        Entity.Cells.Add(c.Key, ProfileSetName)
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Returns the flat material column for the given name, choosing the type or non-type key
        ''' by ForType, and creates the column when the table lacks it. Callers depend on the result
        ''' being non-null because they read c.Key straight away.
        ''' </summary>
        Private Function GetMaterialColumn(t As Table, Category As String, ColumnName As String, ForType As Boolean, EntityModel As Model) As ColumnBase

            Dim Identity As IdentityBase = Nothing
            Dim c As ColumnBase = Nothing
            Dim Key As String

            If ForType Then
                Key = Libraries.IFC4.Identities.GetFlatMaterialIdentityKeyForType(ColumnName)
            Else
                Key = Libraries.IFC4.Identities.GetFlatMaterialIdentityKey(ColumnName)
            End If

            ' An existing column is returned as it is, with no check of its value type or
            ' classification.
            If t.Columns.Contains(Key) Then

                c = t.Columns.Item(Key)

            Else

                If ForType Then
                    Identity = Libraries.IFC4.Identities.GetFlatMaterialIdentityForType(t.Name, Category, ColumnName, EntityModel.Cube)
                Else
                    Identity = Libraries.IFC4.Identities.GetFlatMaterialIdentity(t.Name, Category, ColumnName, EntityModel.Cube)
                End If

                ' An empty column name produces a length-unit measure column with Unique
                ' aggregation; any other name produces a plain string column.
                If ColumnName = "" Then
                    c = t.Columns.Add(Identity, UnitType.Length, AggregationType.Unique)
                Else
                    c = t.Columns.Add(Identity, ColumnType.String)
                End If

                ' The classification is added only to newly created columns, so it is attached
                ' once when the column is first made, never again on later calls.
                c.Classifications.Add(Libraries.DC.Classifications.GetClassification("", EntityModel.Cube))

            End If

            Return c

        End Function

    End Class
End Namespace
