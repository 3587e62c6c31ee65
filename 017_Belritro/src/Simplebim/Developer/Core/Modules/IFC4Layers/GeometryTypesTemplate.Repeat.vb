' Adds a string geometry-type column to every table that carries the items classification, and
' fills it row by row from each row's reference geometry. AddGeometryTypeColumns first builds a
' separate geometry type table through CreateGeometryTypeTable, which also stores the
' added-from-template classification in _dcClassification. It then walks the rows of each
' qualifying table and passes entity rows to AddGeometryTypeValue. That method follows the
' representation references down to their representation items and picks a type label from the
' tables those items belong to. It writes the same label into the item row's new column and into a
' new row of the geometry type table. Both Apply entry points run the same routine.
#Region "Imports"

Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Libraries.DC

#End Region

Namespace simplebim.Developer.Core.Modules.IFC4Layers

    ''' <summary>
    ''' Defines model layer module which add geometry type column to the all item tables
    ''' </summary>
    Public Class GeometryTypesTemplate
        Implements ITemplateModule

#Region "Members"

        ''' <summary>
        ''' Set by CreateGeometryTypeTable and read by AddLayerClassification, so it holds Nothing
        ''' until the geometry type table has been created.
        ''' </summary>
        Private _dcClassification As SemanticClassification

#End Region

#Region "Constructors"

#End Region

#Region "Public Properties"

        Public ReadOnly Property Guid As Guid Implements ITemplateModule.Guid
            Get
                ' A fixed literal, so every instance and every run reports the same template
                ' identity.
                Return New Guid("{0B2801A3-A1FB-429F-A58E-6C651044C1C8}")
            End Get
        End Property

        ''' <summary>
        ''' get template name
        ''' </summary>
        Public ReadOnly Property Name As String Implements ITemplateModule.Name
            Get
                Return "Geometry types"
            End Get
        End Property

        ''' <summary>
        ''' get template description
        ''' </summary>
        Public ReadOnly Property Description As String Implements ITemplateModule.Description
            Get
                Return "Adds a column with geometry type to all data table sheets."
            End Get
        End Property

        ''' <summary>
        ''' Hard-coded to False; it does not depend on the model.
        ''' </summary>
        Public ReadOnly Property Enabled As Boolean Implements ITemplateModule.Enabled
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' get template image
        ''' </summary>
        Public ReadOnly Property Image As Drawing.Bitmap Implements ITemplateModule.Image
            Get
                Return Nothing
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Both Apply overloads delegate to AddGeometryTypeColumns; this one takes the model from
        ''' the view.
        ''' </summary>
        Public Sub Apply(modelView As ModelView) Implements ITemplateModule.Apply
            AddGeometryTypeColumns(Model:=modelView.Model)
        End Sub

        Friend Sub ITemplateModule_Apply(Model As Model) Implements ITemplateModule.Apply

            '//--- add geometry type column to all item tables...
            AddGeometryTypeColumns(Model:=Model)

        End Sub

        ''' <summary>
        ''' Reported as True without checking, since every Apply call adds at least the geometry
        ''' type table to the model.
        ''' </summary>
        Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule.ModelViewChanged
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Reference geometry is only read while deriving labels and is never modified here.
        ''' </summary>
        Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule.ReferenceGeometryChanged
            Get
                Return False
            End Get
        End Property

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' add geometry type columns to all item tables
        ''' </summary>
        Private Sub AddGeometryTypeColumns(Model As Model)

            ' The geometry type table is created before any item table is visited, so
            ' AddGeometryTypeValue always has a table to add rows to.
            Dim geometryTypeIdentity As SemanticIdentity
            Dim itemsClassificationKey As ClassificationKey
            Dim entitiesClassificationKey As ClassificationKey
            Dim item As IdentityBase
            Dim geometryTypeTable As Table

            '//--- create geometry type table...
            geometryTypeTable = CreateGeometryTypeTable(Model:=Model)

            '//--- get item and entity classifications...
            itemsClassificationKey = Model.Cube.Classifications(Classifications.GetInheritanceHierarchyKey("{0DB707D5-73D3-4A69-856E-2367B0FA9DBA}")).Key
            ' Both classification keys are resolved once, outside the loop: the items key chooses
            ' which tables get the column, and the entities key chooses which of those get values.
            entitiesClassificationKey = Model.Cube.Classifications(Classifications.GetInheritanceHierarchyKey("{D30F4971-F36F-4CEF-98E3-E48C34352E1A}")).Key

            ' Tables that carry this identity but lack the entity classification still receive
            ' values through the ElseIf branch below.
            item = Model.Cube.Identities("{CC58ECB9-8995-11CC-851F-006008AD072F}")
            geometryTypeIdentity = Identities.GetIdentity("{663E59F9-8995-11CC-85F2-006008AD072F}", Model:=Model)

            For Each itemTable In Model.Tables

                If itemTable.Classifications.Contains(itemsClassificationKey) Then

                    ' Every item table gets the column, even when no row ends up with a value;
                    ' rows without a derivable type simply get no cell.
                    Dim column = itemTable.Columns.Add(geometryTypeIdentity, ColumnType.String)

                    '//--- search for entities...
                    For Each itemRow In itemTable.Rows

                        ' The test looks only at the table, not at the row, so within one table
                        ' either every row is processed or none is.
                        If itemTable.Classifications.Contains(entitiesClassificationKey) Then

                            AddGeometryTypeValue(geometryTypeTable:=geometryTypeTable, Column:=column, itemRow:=itemRow, Model:=Model)

                        ElseIf itemTable.Identities.Contains(item.Key) Then

                            '//--- handle IfcUnknownEntity ... (derived from DCItem, but no additional parameters)
                            AddGeometryTypeValue(geometryTypeTable:=geometryTypeTable, Column:=column, itemRow:=itemRow, Model:=Model)

                        End If

                    Next

                End If

            Next

        End Sub

        ''' <summary>
        ''' create geometry type table
        ''' </summary>
        Private Function CreateGeometryTypeTable(Model As Model) As Table

            Dim geometryTypeTable As Table
            Dim identity As SemanticIdentity

            ' The table is added under a semantic identity resolved against this model, then
            ' tagged so it can be recognised as template-generated.
            identity = Identities.GetIdentity("{C4920001-87FF-11CC-EB75-006008AD072F}", Model:=Model)

            '//--- create new table for geometry types...
            geometryTypeTable = Model.Tables.Add(identity)
            ' Kept in the field so AddLayerClassification can reuse the same classification later.
            _dcClassification = Libraries.DC.Classifications.GetClassificationIdentity(Libraries.DC.Classifications.KEY_ADDEDFROMTEMPLATE, Model)

            '//--- add the added-from-template classification to table ...
            geometryTypeTable.Classifications.Add(_dcClassification)

            '//--- add geometry type column...
            identity = Identities.GetIdentity("{C4940001-87FF-11CC-EB76-006008AD072F}", Model:=Model)
            ' The column is added under a semantic identity, while AddGeometryTypeValue later
            ' fetches a column from this table by key.
            Dim geometryTypeColumn As ColumnBase = geometryTypeTable.Columns.Add(identity, ColumnType.String)

            Return geometryTypeTable

        End Function

        ''' <summary>
        ''' Example: a row whose only shape representation has exactly one item, stored in a table
        ''' with the second identity, gets GEOMETRY_TYPE_4; if that shape representation has two
        ''' items, the row gets GEOMETRY_TYPE_5.
        ''' </summary>
        Private Sub AddGeometryTypeValue(geometryTypeTable As Table, Column As ColumnBase, itemRow As Row, Model As Model)

            Dim geometryTypeRow As Row
            Dim representation As ReferenceValue
            Dim representationItemRow As Row
            Dim valueString As String
            Dim gtColumn As ColumnBase

            ' An empty string means no type was found; it guards the write at the end, so a row
            ' without a representation gets neither a cell nor a geometry type row.
            valueString = String.Empty

            '//--- get reference geometry...
            representation = itemRow.Helper.GetReferenceValue("{765AC5D4-CC73-4AD7-8FA8-4815B160DBA7}")

            If representation IsNot Nothing Then

                Dim representationItems As ReferenceValueList
                Dim shapeRepresentation As ReferenceValue
                ' The representation row's list of shape representations; when it is Nothing, the
                ' label stays empty.
                Dim representations As ReferenceValueList = Model.Helper.GetReferencedReferenceListValue(representation, "{ECBFE663-8846-1D0A-845D-585351687401}")

                If representations IsNot Nothing Then

                    ' valueString is overwritten for each shape representation, so the last one
                    ' that yields a label decides; one that yields nothing leaves the previous
                    ' label in place.
                    For Each shapeRepresentation In representations

                        representationItems = Model.Helper.GetReferencedReferenceListValue(shapeRepresentation, "REPRESENTATION_ITEMS_KEY")

                        If representationItems IsNot Nothing Then

                            ' Only a single item is classified by its table; any other count,
                            ' including zero, yields GEOMETRY_TYPE_5.
                            If representationItems.Count = 1 Then

                                '//--- get representation item...
                                representationItemRow = Model.Helper.GetTableRow(representationItems.First)

                                With representationItemRow.Table.Identities

                                    If .Contains("{BBF00149-A67D-345D-08B8-EA98CC851F06}") Then

                                        Dim mappingSource As ReferenceValue
                                        Dim mappedRow As Row

                                        '//--- handle ShapeRepresentationItems...
                                        mappingSource = representationItemRow.Helper.GetReferenceValue("{ECC01675-69E1-1D28-847D-585351667401}")

                                        ' Without a mapping source, the label stays whatever an
                                        ' earlier shape representation set, or empty.
                                        If mappingSource IsNot Nothing Then

                                            mappedRow = Model.Helper.GetTableRow(mappingSource)

                                            ' The mapped row's table is checked in order, and the
                                            ' first matching identity wins; any other table falls
                                            ' back to GEOMETRY_TYPE_3.
                                            If mappedRow.Table.Identities.Contains("MAPPED_TABLE_KEY_1") Then
                                                valueString = "GEOMETRY_TYPE_1"
                                            ElseIf mappedRow.Table.Identities.Contains("MAPPED_TABLE_KEY_2") Then
                                                valueString = "GEOMETRY_TYPE_2"
                                            Else
                                                valueString = "GEOMETRY_TYPE_3"
                                            End If

                                        End If

                                    ElseIf .Contains("{C4920002-A67D-31D5-87FE-006008AD072F}") Then

                                        '//--- handle ShapeRepresentationItems...
                                        valueString = "GEOMETRY_TYPE_4"

                                    End If

                                End With

                            Else

                                valueString = "GEOMETRY_TYPE_5"

                            End If

                        End If

                    Next

                End If

            End If

            If Not String.IsNullOrEmpty(valueString) Then

                gtColumn = geometryTypeTable.Columns("GEOMETRY_TYPE_COLUMN_KEY")

                ' The geometry type row is created from itemRow, which ties it to the item, and it
                ' receives the same label as the item's own cell.
                geometryTypeRow = geometryTypeTable.Rows.Add(itemRow)

                geometryTypeRow.Cells.Add(gtColumn.Key, New StringValue(valueString)) '//--- set geometry type value...

                itemRow.Cells.Add(Column.Key, New StringValue(valueString)) '//--- set geometry type value...

            End If

        End Sub

        ''' <summary>
        ''' Attaches the classification that CreateGeometryTypeTable stored; a Nothing column is
        ''' skipped.
        ''' </summary>
        Private Sub AddLayerClassification(column As ColumnBase)

            If column IsNot Nothing Then

                column.Classifications.Add(_dcClassification)

            End If

        End Sub

#End Region

    End Class

End Namespace
