' Adds a text column of storey names to chosen tables of a model, filled by following cell
' references from each row until a row in a "Declarations" table is reached and copying that row's
' "Declarations" text. AddBuildingStoreyNames first resolves the "Building storey name" identity
' and the IFC4 classification and entity keys. It then builds a row-to-text map from the
' Declarations table and scans every table, keeping those that pass the classification or
' IsItemTableMatchingIdentities filter. The recursive rowReferencedTo resolves each row of a kept
' table and reads _buildingStoreyNameIdentity, so that field must be set before the scan. Both
' Apply overloads run the same work, one from a view's model and one from a model directly.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    Public Class BuildingStoreyNameTemplate : Implements ITemplateModule

#Region "Declarations"
        Private _buildingStoreyNameIdentity As SemanticIdentity
        Private _buildingStoreyClassification As SemanticClassification
#End Region

#Region "Template Module"
        ReadOnly Property Guid As Guid Implements ITemplateModule.Guid
            Get
                Return New Guid("76c78320-197c-4f08-bfab-2f2322de1c02")
            End Get
        End Property

        ReadOnly Property Name As String Implements ITemplateModule.Name
            Get
                Return "Building storey name layer-adding template"
            End Get
        End Property

        ReadOnly Property Description As String Implements ITemplateModule.Description
            Get
                Return "Adds a 'Building storey name' to each building storey."
            End Get
        End Property

        ReadOnly Property Enabled As Boolean Implements ITemplateModule.Enabled
            Get
                Return False
            End Get
        End Property

        ReadOnly Property Image As Bitmap Implements ITemplateModule.Image
            Get
                Return Nothing
            End Get
        End Property

        Sub Apply(modelView As ModelView) Implements ITemplateModule.Apply
            Dim model As Model = modelView.Model
            AddBuildingStoreyNames(model)
        End Sub

        Friend Sub Apply(model As Model)
            AddBuildingStoreyNames(model)
        End Sub

        ''' <summary>
        ''' Together with ModelViewChanged and ReferenceGeometryChanged, this tells the host that
        ''' Apply alters the model and its view but leaves reference geometry as it was.
        ''' </summary>
        ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
            Get
                Return True
            End Get
        End Property

        ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule.ModelViewChanged
            Get
                Return True
            End Get
        End Property

        ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule.ReferenceGeometryChanged
            Get
                Return False
            End Get
        End Property

        Private Sub AddBuildingStoreyNames(ByRef model As Model)
            ' (1) Identity
            Dim identity As SemanticIdentity = Simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("Building storey name", model)
            With identity.Metadata
                .SetItem("Value Type")
            End With
            ' rowReferencedTo reads this field for every row it visits, so it must be assigned
            ' here, before the table scan below.
            _buildingStoreyNameIdentity = Simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("Building storey name", model)

            ' (2) Classification
            Const modelClassification As String = "Building"
            Const storeyClassification As String = "Story"

            Const entityProduct As String = "product"
            Const entityBuildingElement As String = "building-element"
            Const entityBuilding As String = "building"
            Const entityBuildingStorey As String = "building-storey"

            Dim keyModelClassification As ClassificationKey = Nothing
            Dim keyBuildingIdentityKey As String
            Dim keyBuildingStoreyIdentityKey As String
            Dim keyBuildingProductIdentityKey As String = String.Empty
            Dim keyBuildingElementIdentityKey As String = String.Empty
            Dim _table As Table

            ' The "Building" classification is looked up by its IFC4 inheritance hierarchy key and
            ' turned into the cube's ClassificationKey; any table carrying that key passes the
            ' filter in the scan without the identity check.
            Dim modelClassificationKey As String = IFC4.Classifications.GetInheritanceHierarchyKey(modelClassification)
            keyModelClassification = model.Cube.Classifications(modelClassificationKey).Key

            keyBuildingIdentityKey = IFC4.Identities.GetEntityIdentityKey(entityBuilding)
            keyBuildingStoreyIdentityKey = IFC4.Identities.GetEntityIdentityKey(entityBuildingStorey)
            keyBuildingProductIdentityKey = IFC4.Identities.GetEntityIdentityKey(entityProduct)
            keyBuildingElementIdentityKey = IFC4.Identities.GetEntityIdentityKey(entityBuildingElement)

            Dim buildingStoreyClassification As SemanticClassification = Simplebim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity(storeyClassification, model)

            ' (3) Excel mapping for building element names
            Dim xlsxColumn As String = "Declarations"
            _table = model.Tables.Item(IFC4.Identities.GetEntityIdentityKey("Declarations"))

            ' Each Declarations row is mapped once to its text, so Add never meets a duplicate
            ' key.
            Dim elementNameMap As New Dictionary(Of Row, String)

            Dim xlsxName As StringColumn = DirectCast(_table.Columns(xlsxColumn), StringColumn)

            For Each row In _table.Rows
                Dim value As String = String.Empty
                ' Rows with no string value in the "Declarations" column are left out of the map,
                ' so storey rows that resolve to them get no name cell.
                If row.Helper.TryGetString(xlsxName, value) Then
                    elementNameMap.Add(row, value)
                End If
            Next

            ' (A) Add the building storey name as String column to existing model building storey tables
            For Each itemTable In model.Tables
                ' For example, a table whose identities hold only the product entity key passes
                ' through IsItemTableMatchingIdentities even when it lacks the "Building"
                ' classification.
                If itemTable.Classifications.Contains(keyModelClassification) OrElse
                IsItemTableMatchingIdentities(itemTable, keyBuildingIdentityKey,
                keyBuildingStoreyIdentityKey, keyBuildingProductIdentityKey, keyBuildingElementIdentityKey) Then

                    ' Only tables that already hold a column under the storey-name identity key
                    ' are filled, because that column is the reference source rowReferencedTo
                    ' follows.
                    If itemTable.Columns.Contains(_buildingStoreyNameIdentity.Key) Then

                        Dim buildingStoreyTable As Table = itemTable
                        Dim buildingStoreyAttribute As ReferencedByColumn = buildingStoreyTable.Columns(_buildingStoreyNameIdentity.Key)
                        ' The new text column is created with Sum aggregation and tagged with the
                        ' "Story" classification on the next line.
                        Dim nameAttribute As StringColumn = buildingStoreyTable.Columns.Add(identity, ColumnType.String, AggregationType.Sum)
                        nameAttribute.Classifications.Add(buildingStoreyClassification)

                        For Each buildingStoreyRow As Row In buildingStoreyTable.Rows
                            Dim elementRow As Row = Nothing
                            ' A cell is written only when the search reaches a Declarations row
                            ' and that row has text in the map; otherwise the row's cell stays
                            ' absent.
                            If rowReferencedTo(buildingStoreyRow, elementRow) Then
                                If elementNameMap.ContainsKey(elementRow) Then
                                    buildingStoreyRow.Cells.Add(nameAttribute.Key, elementNameMap(elementRow))
                                End If
                            End If
                        Next

                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Returns True when the table's identities contain any of the four keys and False only
        ''' when all four are missing; the caller passes the building, building-storey, product and
        ''' building-element entity keys in that order.
        ''' </summary>
        Private Function IsItemTableMatchingIdentities(ByVal table As Table, ByVal storeyKey As String, ByVal nameKey As String,
                               ByVal productKey As String, buildingElementKey As String) As Boolean
            If table.Identities.Contains(storeyKey) Then
                Return True
            End If
            If table.Identities.Contains(nameKey) Then
                Return True
            End If
            ' For example, with neither of the first two keys present, a table holding just
            ' buildingElementKey skips this outer If and reaches Return True, while one holding
            ' none of the four returns False here.
            If Not table.Identities.Contains(productKey) Then
                If Not table.Identities.Contains(buildingElementKey) Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Searches depth-first through the rows referenced from this row's storey-name column. The
        ''' first row found in a table whose identities contain the entity key of "Declarations" is returned in
        ''' referencedrow. Returns False when the column is absent or no chain of references reaches
        ''' such a table.
        ''' </summary>
        Private Function rowReferencedTo(row As Row, ByRef referencedrow As Row) As Boolean
            Dim ValueColumnReferencedBy As ReferencedByColumn
            ' Each visited row reads its own table's column under the same storey-name key, so
            ' every table along a reference chain needs that column for the search to continue
            ' through it.
            ValueColumnReferencedBy = row.Table.Columns(_buildingStoreyNameIdentity.Key)
            If ValueColumnReferencedBy IsNot Nothing Then
                Dim rows As RowCollection = Nothing
                If row.Helper.TryGetReferencedRows(ValueColumnReferencedBy, rows) Then
                    For Each referencingRow In rows
                        ' A referenced row ends the search as soon as its table carries the
                        ' Declarations entity identity; rows are tried in the collection's order,
                        ' so the first such row found wins.
                        If referencingRow.Table.Identities.Contains(IFC4.Identities.GetEntityIdentityKey("Declarations")) Then
                            referencedrow = referencingRow
                            Return True
                        Else
                            ' Otherwise the search descends into that row's own references;
                            ' referencedrow is assigned only just before a True result, so a
                            ' failed branch leaves it unchanged.
                            If rowReferencedTo(referencingRow, referencedrow) Then
                                ' Assigning to the function name and exiting returns True, the
                                ' same as Return True.
                                rowReferencedTo = True
                                Exit Function
                            End If
                        End If
                    Next
                End If
            End If
            ' Reached when the column is missing, no rows are referenced, or no branch leads to a
            ' Declarations row.
            Return False
        End Function

#End Region

    End Class

End Namespace
