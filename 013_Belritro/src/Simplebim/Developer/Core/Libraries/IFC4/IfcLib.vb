' Adds derived jump reference columns to a data model, so each entity row links straight to the
' entities on the far side of its relationship objects and skips the relationship rows in between.
' AddJumpColumns walks a lookup of relationship attributes and finds every model table that holds
' the entity, by IFC4 or IFC2x3 classification or identity. For each row it asks GetRelationValues
' to follow the row's relationship references to their relating or related ends.
' AddOpeningAndFillingsBelritroIdentities tags particular jump-attribute columns with extra
' identities. InverseItem is a separate immutable record describing one inverse attribute.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary>
    ''' Holds the entity that owns the inverse, the entity carrying the forward attribute, that
    ''' attribute's name, and whether the inverse yields a list; all four are set once in a
    ''' constructor.
    ''' </summary>
    Public Class InverseItem

        Private ReadOnly _baseEntity As String
        Private ReadOnly _inverseEntity As String
        Private ReadOnly _attributeOnInverseEntity As String
        Private ReadOnly _isList As Boolean

        Public Sub New(baseEntity As String, inverseEntity As String, attributeOnInverseEntity As String, isList As Boolean)
            _baseEntity = baseEntity
            _inverseEntity = inverseEntity
            _attributeOnInverseEntity = attributeOnInverseEntity
            _isList = isList
        End Sub

        ''' <summary>
        ''' Copies the four values one by one from the IFC2x3 form, so the same description serves
        ''' IFC4.
        ''' </summary>
        Public Sub New(item As IFC2x3.InverseItem)
            _baseEntity = item.BaseEntity
            _inverseEntity = item.InverseEntity
            _attributeOnInverseEntity = item.AttributeOnInverseEntity
            _isList = item.IsList
        End Sub

        Public ReadOnly Property BaseEntity As String
            Get
                Return _baseEntity
            End Get
        End Property

        Public ReadOnly Property InverseEntity As String
            Get
                Return _inverseEntity
            End Get
        End Property

        Public ReadOnly Property AttributeOnInverseEntity As String
            Get
                Return _attributeOnInverseEntity
            End Get
        End Property

        Public ReadOnly Property IsList As Boolean
            Get
                Return _isList
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Has only shared members; the private constructor keeps it from being instantiated.
    ''' </summary>
    Public Class Jump

        Private Sub New()

        End Sub

        ''' <summary>
        ''' For each relationship attribute entry, adds one reference-list jump column to every
        ''' matching table that lacks it, then fills it row by row. includeDeletedIfc2X3Columns is
        ''' passed to all three lookups. Tables that already have the jump column are skipped, so
        ''' repeating the call adds nothing for them.
        ''' </summary>
        Public Shared Sub AddJumpColumns(model As Model, includeDeletedIfc2X3Columns As Boolean)

            Dim relating = DC.Classifications.GetClassification("IFC4_REL_RELATING", model)
            Dim relationJump = DC.Classifications.GetClassification("RELATION_JUMP", model)

            'key: tableclass|entityclass|attribute
            'value: reference attribute name
            Dim relAttributeDictionary = Libraries.IFC4.Tables.GetRelAttributeDictionary(includeDeletedIfc2X3Columns)

            'key: related entity class of inverse relation
            'value: name of relatingattribute
            Dim relRelatingDictionary = Libraries.IFC4.Tables.GetRelRelatingDictionary(includeDeletedIfc2X3Columns)

            ' Rekeys relating-attribute names from lookup keys to the model's TableKey and drops
            ' tables absent from this model, because GetRelationValues looks them up by the key of
            ' the row it reaches. Each entry must resolve to a distinct table, since
            ' Dictionary.Add throws on a repeated key.
            Dim tableRelRelatingDictionary = New Dictionary(Of TableKey, String)
            For Each entry In relRelatingDictionary
                Dim relTable = model.Tables(entry.Key)
                If relTable IsNot Nothing Then tableRelRelatingDictionary.Add(relTable.Key, entry.Value)
            Next

            Dim relRelatedDictionary = Libraries.IFC4.Tables.GetRelRelatedDictionary(includeDeletedIfc2X3Columns)
            ' Same rekeying for related-attribute names, which are used when the source row is
            ' itself the relating end.
            Dim tableRelRelatedDictionary = New Dictionary(Of TableKey, String)
            For Each entry In relRelatedDictionary
                Dim relTable = model.Tables(entry.Key)
                If relTable IsNot Nothing Then tableRelRelatedDictionary.Add(relTable.Key, entry.Value)
            Next

            For Each entry In relAttributeDictionary
                ' The key must split into at least three pipe-separated parts; for example "A|B|c"
                ' gives table class A, entity class B and attribute c.
                Dim tableEntityAttribute = entry.Key.Split("|"c)
                Dim tableClass As String = tableEntityAttribute(0)
                Dim entityClass As String = tableEntityAttribute(1)
                Dim attributeName As String = tableEntityAttribute(2)

                Dim jumpIdentity As SemanticIdentity
                ' External-reference relationships take their jump identity from the IFC2x3
                ' library, passing the model; all others use the IFC4 library with the cube.
                If tableClass = "IfcExternalReferenceRelationship" Then
                    jumpIdentity = Libraries.IFC2x3.Identities.GetJumpAttributeIdentity(entityClass, attributeName, entry.Value, model)
                Else
                    jumpIdentity = Libraries.IFC4.Identities.GetJumpAttributeIdentity(entityClass, attributeName, entry.Value, model.Cube)
                End If

                ' The four lookups below resolve the IFC4 and IFC2x3 inheritance classification
                ' and entity identity where the cube has them; a missing one just disables that
                ' test in the table loop.
                Dim inheritanceClassificationKey As String = Classifications.GetInheritanceHierarchyKey(entityClass)
                Dim hasInheritanceClassification As Boolean
                Dim inheritanceClassKey As ClassificationKey
                If model.Cube.Classifications.Contains(inheritanceClassificationKey) Then
                    inheritanceClassKey = model.Cube.Classifications.Item(inheritanceClassificationKey).Key
                    hasInheritanceClassification = True
                Else
                    hasInheritanceClassification = False
                End If

                Dim entityIdentityKey = Identities.GetEntityIdentityKey(entityClass)
                Dim hasEntityIdentity As Boolean
                Dim itemKey As IdentityKey
                If model.Cube.Identities.Contains(entityIdentityKey) Then
                    itemKey = model.Cube.Identities.Item(entityIdentityKey).Key
                    hasEntityIdentity = True
                Else
                    hasEntityIdentity = False
                End If

                Dim ifc2x3InheritanceClassificationKey As String = IFC2x3.Classifications.GetInheritanceHierarchyKey(entityClass)
                Dim ifc2x3HasInheritanceClassification As Boolean
                Dim ifc2x3ClassificationKey As ClassificationKey
                If model.Cube.Classifications.Contains(ifc2x3InheritanceClassificationKey) Then
                    ifc2x3ClassificationKey = model.Cube.Classifications.Item(ifc2x3InheritanceClassificationKey).Key
                    ifc2x3HasInheritanceClassification = True
                Else
                    ifc2x3HasInheritanceClassification = False
                End If

                Dim ifc2x3IdentityKey = IFC2x3.Identities.GetEntityIdentityKey(entityClass)
                Dim ifc2x3HasEntityIdentity As Boolean
                Dim ifc2x3ItemKey As IdentityKey
                If model.Cube.Identities.Contains(ifc2x3IdentityKey) Then
                    ifc2x3ItemKey = model.Cube.Identities.Item(ifc2x3IdentityKey).Key
                    ifc2x3HasEntityIdentity = True
                Else
                    ifc2x3HasEntityIdentity = False
                End If

                For Each modelTable In model.Tables
                    Dim foundEntity = False

                    ' A table matches on the first of four tests that succeeds: IFC4
                    ' classification, IFC4 identity, IFC2x3 classification, IFC2x3 identity. This
                    ' lets tables from either schema receive jump columns.
                    If hasInheritanceClassification AndAlso modelTable.Classifications.Contains(inheritanceClassKey) Then foundEntity = True
                    If Not foundEntity AndAlso hasEntityIdentity AndAlso modelTable.Identities.Contains(itemKey) Then foundEntity = True

                    If Not foundEntity AndAlso ifc2x3HasInheritanceClassification AndAlso modelTable.Classifications.Contains(ifc2x3ClassificationKey) Then foundEntity = True
                    If Not foundEntity AndAlso ifc2x3HasEntityIdentity AndAlso modelTable.Identities.Contains(ifc2x3ItemKey) Then foundEntity = True

                    If Not foundEntity Then Continue For
                    If foundEntity Then
                        ' An existing jump column is neither rebuilt nor refilled.
                        If modelTable.Columns.Contains(jumpIdentity.Key) Then
                            Continue For
                        Else
                            ' The forward reference column is sought under its IFC4 attribute key
                            ' first, then under the IFC2x3 key; if neither exists, the table gets
                            ' no jump column.
                            Dim attributeIdentityKey = Identities.GetAttributeIdentityKey(entityClass, attributeName)
                            Dim refColumn As ColumnBase = modelTable.Columns(attributeIdentityKey)
                            If refColumn Is Nothing Then
                                attributeIdentityKey = IFC2x3.Identities.GetAttributeIdentityKey(entityClass, attributeName)
                                refColumn = modelTable.Columns(attributeIdentityKey)
                            End If

                            If refColumn IsNot Nothing Then
                                ' The source column is marked RELATION_JUMP and the new column is
                                ' classified as relating, which ties the pair together.
                                refColumn.Classifications.Add(relationJump)

                                Dim jumpColumn As ColumnBase = modelTable.Columns.Add(jumpIdentity, ColumnType.Reference, AggregationType.List)
                                jumpColumn.ListType = ListType.List
                                jumpColumn.Classifications.Add(relating)

                                Dim values As New ReferenceValueList
                                ' Every row gets a cell, even an empty list when the row has no
                                ' usable references.
                                For Each tableRow In modelTable.Rows
                                    values = GetRelationValues(model, modelTable, refColumn, tableRow, tableRelRelatingDictionary, tableRelRelatedDictionary)
                                    tableRow.Cells.Add(jumpColumn.Key, values)
                                Next
                            End If
                        End If
                    End If
                Next

            Next
        End Sub

        ''' <summary>
        ''' Gives the opening-element fills-voids jump column on the voids and fills relationship
        ''' tables the XTR-rows identity, and gives the fills relationship's relating-opening column
        ''' on the spatial structure table the deleted-rows identity. Each step runs only when both
        ''' the table and the column exist. relTable and relColumn are read only after a successful
        ''' TryGet, so values left from an earlier check are never used.
        ''' </summary>
        Public Shared Sub AddOpeningAndFillingsBelritroIdentities(model As Model)
            Dim openFills As IdentityBase = model.Cube.Identities.Item(Identities.GetJumpAttributeIdentityKey("IFCOPENINGELEMENT", "FILLSVOIDS"))
            Dim fillsOpen As IdentityBase = model.Cube.Identities.Item(Identities.GetJumpAttributeIdentityKey("IFCRELFILLSELEMENT", "RELATINGOPENINGELEMENT"))
            Dim xtrRows = DC.Identities.GetIdentity("DC_OPENING_ELEMENT_XTR_ROWS", model.Cube)
            Dim deletedRows = DC.Identities.GetIdentity("DC_RELATION_DELETED_ROWS", model.Cube)

            Dim relTable As Table = Nothing
            Dim relColumn As ColumnBase = Nothing

            If model.Tables.TryGetTable("IFC4_REL_VOIDS_ELEMENT", relTable) Then
                If relTable.TryGetColumn(openFills, relColumn) Then
                    relColumn.Identities.Add(xtrRows)
                End If
            End If

            If model.Tables.TryGetTable("IFC4_REL_FILLS_ELEMENT", relTable) Then
                If relTable.TryGetColumn(openFills, relColumn) Then
                    relColumn.Identities.Add(xtrRows)
                End If
            End If

            If model.Tables.TryGetTable("IFCSPATIALSTRUCTUREELEMENT", relTable) Then
                If relTable.TryGetColumn(fillsOpen, relColumn) Then
                    relColumn.Identities.Add(deletedRows)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Follows each relationship row referenced from sourceRow through refColumn and collects
        ''' the entities on its other end. If the relating attribute points elsewhere, that target
        ''' is the jump. If it points back to sourceRow, the related attribute's value or values are
        ''' taken instead. Example: W references R1 and R2; R1's relating value is S, so S is added;
        ''' R2's relating value is W, so its related list [A, B] is merged, giving S, A and B.
        ''' </summary>
        Private Shared Function GetRelationValues(
            sourceModel As Model,
            sourceTable As Table,
            refColumn As ColumnBase,
            sourceRow As Row,
            tableRelRelatingDictionary As Dictionary(Of TableKey, String),
            tableRelRelatedDictionary As Dictionary(Of TableKey, String)
        ) As ReferenceValueList

            Dim values As New ReferenceValueList
            Dim refs As ReferenceValueList = Nothing

            ' With no reference list for this row, the loop is skipped and an empty list is
            ' returned.
            If sourceRow.Helper.TryGetReferenceValueList(refColumn, refs) Then

                For Each refVal In refs
                    Dim otherRow As Row = sourceModel.Helper.GetTableRow(refVal)
                    ' References that resolve to no row are skipped without a warning.
                    If otherRow IsNot Nothing Then

                        If tableRelRelatingDictionary.ContainsKey(otherRow.Table.Key) Then

                            Dim relattributeName As String = tableRelRelatingDictionary(otherRow.Table.Key)
                            Dim relColumn As ColumnBase = Nothing

                            Dim relVal As ReferenceValue = Nothing
                            ' A relationship row with no relating value adds nothing and raises no
                            ' warning.
                            If otherRow.Helper.TryGetReferenceValue(relattributeName, relVal) Then
                                If relVal <> sourceRow.Reference Then
                                    values.Add(relVal)
                                Else
                                    If tableRelRelatedDictionary.ContainsKey(otherRow.Table.Key) Then
                                        relattributeName = tableRelRelatedDictionary(otherRow.Table.Key)
                                        ' The related name must be a column of that relationship
                                        ' table, as its aggregation type is read at once. A
                                        ' single-valued column adds one reference; a list column
                                        ' is merged whole.
                                        relColumn = otherRow.Table.Columns(relattributeName)

                                        If relColumn.AggregationType = AggregationType.Single Then
                                            If otherRow.Helper.TryGetReferenceValue(relColumn, relVal) Then
                                                values.Add(relVal)
                                            End If
                                        Else
                                            Dim relVals As ReferenceValueList = Nothing
                                            If otherRow.Helper.TryGetReferenceValueList(relColumn, relVals) Then
                                                values.Merge(relVals)
                                            End If
                                        End If
                                    Else
                                        ' A table with a relating entry but no related entry is
                                        ' reported, and that relationship adds no values.
                                        Application.ReportWarning($"no relating information for jumping to {otherRow.Table.Name}")
                                    End If
                                End If
                            End If
                        Else
                            ' Relationship tables missing from the relating lookup are reported
                            ' and skipped, while the row keeps values found through its other
                            ' references.
                            Application.ReportWarning($"{otherRow.Table.Name} is not prepared for jumps!")
                        End If
                    End If
                Next
            End If

            Return values
        End Function

    End Class
End Namespace
