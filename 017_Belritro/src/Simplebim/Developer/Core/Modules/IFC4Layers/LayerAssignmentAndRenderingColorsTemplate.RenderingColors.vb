' Adds a layer-name column to selected model tables and gives their rows 3D appearance overrides,
' colored from style and material data reached through row references. Both Apply overloads funnel
' into Apply2, which takes each table that carries the IFC4 classification or passes
' ConsideredTable. For each row it walks reference chains in a fixed order: representation styles
' of a material, then representation items, then material associations. The helper functions
' return True at the first color they can read and hand the RGB list and alpha back through ByRef
' arguments. ColorFromCellValues and ConvertAlphaToTransparency turn those into a Color and a
' Transparency, and AddAppearance registers each distinct pair once in the cube. The tableKey
' field must be set by Apply2 before SetAppearanceColor runs.
Imports Belritro.simplebim.Developer.Core.DataCube

Namespace simplebim.Developer.Core.Modules.IFC4Layers
Public Class LayerAssignmentAndRenderingColorsTemplate
  Implements DataCube.Layers.ITemplateModule

  ''' <summary>
  ''' Key of the "Item" table, written by Apply2 before its table loop and read by
  ''' SetAppearanceColor to collect rows that point at a candidate row; it keeps its value between
  ''' Apply calls.
  ''' </summary>
  Private tableKey As Identification.TableKey

  ''' <summary>
  ''' A new Guid is built from the same literal on every read, so the module's identity stays fixed
  ''' across sessions.
  ''' </summary>
  Public ReadOnly Property Guid As System.Guid Implements DataCube.Layers.ITemplateModule.Guid
    Get
      Return New System.Guid("df5d788b-d18d-4e39-b250-99a75a76442d")
    End Get
  End Property
  Public ReadOnly Property Name As String Implements DataCube.Layers.ITemplateModule.Name
    Get
      Return "Layer assignment + rendering colors"
    End Get
  End Property
  Public ReadOnly Property Description As String Implements DataCube.Layers.ITemplateModule.Description
    Get
      Return "Creates appearance dictionary, adds columns for items, assigns layers and 3D color identifiers"
    End Get
  End Property
  ''' <summary>
  ''' Always False.
  ''' </summary>
  Public ReadOnly Property Enabled As Boolean Implements DataCube.Layers.ITemplateModule.Enabled
    Get
      Return False
    End Get
  End Property
  Public ReadOnly Property Image As System.Drawing.Bitmap Implements DataCube.Layers.ITemplateModule.Image
    Get
      Return Nothing
    End Get
  End Property
  ''' <summary>
  ''' Both Apply overloads reduce to the same model-level work in Apply2; the view overload only
  ''' passes on the view's Model.
  ''' </summary>
  Public Sub Apply(modelView As DataCube.DataModelView.ModelView) Implements DataCube.Layers.ITemplateModule.Apply
    Apply2(modelView.Model)
  End Sub
  Public Sub Apply(o As DataCube.DataModel.Model)
    Apply2(o)
  End Sub

  ''' <summary>
  ''' Reports that both the model and the model view change, because Apply2 adds columns and cells
  ''' and sets appearance overrides on rows.
  ''' </summary>
  Public ReadOnly Property ModelChanged As Boolean Implements DataCube.Layers.ITemplateModule.ModelChanged
    Get
      Return True
    End Get
  End Property
  Public ReadOnly Property ModelViewChanged As Boolean Implements DataCube.Layers.ITemplateModule.ModelViewChanged
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' No reference geometry is altered, although new entries are added to the cube's Appearances3D.
  ''' </summary>
  Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements DataCube.Layers.ITemplateModule.ReferenceGeometryChanged
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Lets four extra table identities in alongside tables classified under IFC4; a table with any
  ''' one of them is processed even without the classification.
  ''' </summary>
  Private Function ConsideredTable(o As DataModel.Table) As Boolean
    If o.Identities.Contains("IfcDistributionChamberElement") Then Return True
    If o.Identities.Contains("IfcElectricApplicianceType") Then Return True
    If o.Identities.Contains("IfcWallType") Then Return True
    If o.Identities.Contains("IfcMemberType") Then Return True
    Return False
  End Function

  ''' <summary>
  ''' Does all the work for one model: it finds the layer identity, adds the column per qualifying
  ''' table, then resolves a layer name and a color for every row. Three separate result slots are
  ''' kept per row (appearanceValueList/redValue, memberValueList/blueByteValue,
  ''' appearanceByteValueList/greenByteValue), each with its own flag, so one lookup path cannot
  ''' overwrite another path's color; the final If chain picks among them by priority.
  ''' </summary>
  Private Sub Apply2(o As DataModel.Model)
    Dim testString As String
    Dim classificationKey As Identification.ClassificationKey
    Dim valueIdentity As Identification.SemanticIdentity
    Dim classificationObjectID As String
    Dim tableColumn As DataModel.ColumnBase = Nothing
    Dim valueValidated As Boolean
    Dim appearanceValueList As DataModel.CellValues.DoubleValueList
    Dim redValue As DataModel.CellValues.DoubleValue
    Dim rc As Query.RowCollection
    Dim materialRow As DataModel.Row
    Dim columnRows As Query.RowCollection
    Dim materialRowValidated As Boolean
    Dim appearanceByteValueList As DataModel.CellValues.DoubleValueList
    Dim greenByteValue As DataModel.CellValues.DoubleValue
    Dim identity2 As Identification.IdentityBase
    Dim appearanceNameAssigned As Boolean
    Dim appearanceName As String
    Dim colorByteColumnAdded As Boolean
    Dim memberValueList As DataModel.CellValues.DoubleValueList
    Dim appearanceMemberColumnAssigned As Boolean
    Dim blueByteValue As DataModel.CellValues.DoubleValue

    materialRow = Nothing
    columnRows = Nothing
    rc = Nothing
    testString = String.Empty
    appearanceValueList = Nothing
    redValue = Nothing
    appearanceByteValueList = Nothing
    greenByteValue = Nothing
    memberValueList = Nothing
    blueByteValue = Nothing
    appearanceName = String.Empty
    identity2 = Nothing
    valueValidated = False
    appearanceNameAssigned = False
    materialRowValidated = False
    appearanceMemberColumnAssigned = False
    colorByteColumnAdded = False

    ' Without this cube identity the method returns before touching any table, and tableKey is not
    ' set on this call.
    If Not o.Cube.Identities.Contains("SchamatischeBedeutung") Then Exit Sub

    identity2 = o.Cube.Identities.Item("SchamatischeBedeutung")
    'get IFC4 system from cube
    classificationObjectID = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IFC4")
    ' The IFC4 classification key is what later decides, together with ConsideredTable, which
    ' tables receive the new column.
    classificationKey = o.Cube.Classifications.Item(classificationObjectID).Key

    'get identity for table column
    valueIdentity = Libraries.DC.Identities.GetIdentity("SemanticLayerAssignment", o)

    ' Metadata is set on the shared identity once, so every column added with it below carries the
    ' same settings.
    With valueIdentity.Metadata
      .SetItem("Text")
      .SetItem("Color", "cornflowerblue")
    End With

    'get table ids
    tableKey = o.Tables.Item("Item").Key

    ' Every table of the model is visited; tables that neither carry the IFC4 classification nor
    ' pass ConsideredTable are left untouched.
    For Each table As DataModel.Table In o.Tables
      If table.Classifications.Contains(classificationKey) OrElse ConsideredTable(table) Then
        'Add new layer column
        tableColumn = table.Columns.Add(valueIdentity, DataCube.DataModel.Columns.ColumnType.String)
        ' Reset per table: tables with the TemporalElement identity make CellValuesFromColorRgbRow
        ' accept a color only when its alpha is above 0.
        colorByteColumnAdded = False
        If table.Identities.Contains("TemporalElement") Then
          colorByteColumnAdded = True
        End If

        ' Reads may come from a referenced boundary row, but cells and overrides are always
        ' written to the table's own row.
        For Each row As DataModel.Row In table.Rows
          Dim appearanceIdentifier As String
          Dim appearanceColor As System.Drawing.Color
          Dim boundaryRowAvailable As Boolean
          Dim boundaryRow As DataModel.Row
          Dim elementRow As DataModel.Row

          boundaryRow = Nothing
          boundaryRowAvailable = False
          elementRow = Nothing
          ' When the row references a SpaceBoundary1stLevel row, all lookups below start from that
          ' row instead of the row itself.
          If row.Helper.TryGetReferencedRow("SpaceBoundary1stLevel", boundaryRow) Then
            boundaryRowAvailable = True
            elementRow = boundaryRow
          Else
            elementRow = row
          End If

          ' All per-row results are cleared here, so nothing found for the previous row can leak
          ' into this one.
          rc = Nothing
          materialRow = Nothing
          columnRows = Nothing
          appearanceValueList = Nothing
          redValue = Nothing
          appearanceByteValueList = Nothing
          greenByteValue = Nothing
          memberValueList = Nothing
          blueByteValue = Nothing
          appearanceName = String.Empty
          valueValidated = False
          appearanceNameAssigned = False
          materialRowValidated = False
          appearanceMemberColumnAssigned = False

          ' The space material reference is tried first; the slab material reference is only used
          ' if the space lookup fails.
          If elementRow.Helper.TryGetReferencedRow("IfcSpaceMaterial", materialRow) OrElse elementRow.Helper.TryGetReferencedRow("IfcSlabMaterial", materialRow) Then
            If materialRow.Helper.TryGetReferencedRows("IfcMaterialDefinitionRepresentation", columnRows) Then
              For Each repRow As DataModel.Row In columnRows
                ' The description is compared in upper case, so any casing of "Material Colour"
                ' matches; only the first matching representation row is used, because of the Exit
                ' For after this block.
                If repRow.Helper.TryGetString("Description", testString) AndAlso testString.ToUpper = "MATERIAL COLOUR" Then
                  Dim repShapeRows As Query.RowCollection = Nothing
                  If repRow.Helper.TryGetReferencedRows("IfcRepresentation", repShapeRows) Then
                    For Each shapeRepresentationRow As DataModel.Row In repShapeRows
                      ' Shape rows from the IfcRepresentation table are followed through Items and
                      ' MappedRepresentation to the mapped items, and each item is tried for a
                      ' color until one succeeds.
                      If shapeRepresentationRow.Table.Identities.Contains("IfcRepresentation") Then
                        Dim representationMap As DataModel.Row = Nothing
                        If shapeRepresentationRow.Helper.TryGetReferencedRow("Items", representationMap) Then
                          Dim represetationMapSource As DataModel.Row = Nothing
                          If representationMap.Helper.TryGetReferencedRow("MappedRepresentation", represetationMapSource) Then
                            Dim itemRows As Query.RowCollection = Nothing
                            If represetationMapSource.Helper.TryGetReferencedRows("Items", itemRows) Then
                              For Each itemRow As DataModel.Row In itemRows
                                If Not valueValidated AndAlso SetAppearanceColor(o, appearanceValueList, redValue, itemRow, colorByteColumnAdded) Then
                                  valueValidated = True
                                End If
                              Next
                              ' The layer name and a possible color table color are looked up on
                              ' the mapped source's Styles; results go to the same slot as the
                              ' item colors.
                              If Not appearanceNameAssigned Then
                                SetLayerColorDataInRow_ByTable(elementRow, tableColumn, represetationMapSource, valueValidated, appearanceNameAssigned, appearanceName, appearanceValueList, redValue)
                              End If
                            End If
                          End If
                        End If
                      ElseIf shapeRepresentationRow.Table.Identities.Contains("MappedItemIdentity1") OrElse shapeRepresentationRow.Table.Identities.Contains("MappedItemIdentity2") Then
                        Dim uniformRepresentationRow As DataModel.Row = Nothing
                        If TryGetMappedRow(shapeRepresentationRow, uniformRepresentationRow) Then
                          If SetAppearanceColor(o, appearanceValueList, redValue, uniformRepresentationRow, colorByteColumnAdded) Then
                            valueValidated = True
                          End If
                          If Not appearanceNameAssigned Then
                            SetLayerColorDataInRow_ByTable(elementRow, tableColumn, uniformRepresentationRow, valueValidated, appearanceNameAssigned, appearanceName, appearanceValueList, redValue)
                          End If
                        End If
                      End If
                      ' Whatever branch ran, the shape row itself is tried last for a color and
                      ' for a layer name if those are still missing.
                      If Not valueValidated AndAlso SetAppearanceColor(o, appearanceValueList, redValue, shapeRepresentationRow, colorByteColumnAdded) Then
                        valueValidated = True
                      End If
                      If Not appearanceNameAssigned Then
                        SetLayerColorDataInRow_ByTable(elementRow, tableColumn, shapeRepresentationRow, valueValidated, appearanceNameAssigned, appearanceName, appearanceValueList, redValue)
                      End If
                      ' Further shape rows are skipped only once both a color and a layer name are
                      ' known.
                      If valueValidated AndAlso appearanceNameAssigned Then Exit For
                    Next
                  End If

                  ' As a fallback the representation items are scanned; their color goes to the
                  ' separate materialRowValidated slot, while the layer name still fills
                  ' appearanceName.
                  If Not valueValidated OrElse Not appearanceNameAssigned Then
                    If repRow.Helper.TryGetReferencedRows("IfcRepresentationItem", rc) Then
                      GetLayerColorRgb_Assignment(elementRow, tableColumn, materialRowValidated, appearanceNameAssigned, appearanceName, appearanceByteValueList, greenByteValue, rc)
                    End If
                  End If
                  Exit For
                End If
              Next
            End If
          End If

          ' Material associations are only searched when neither representation path gave a color;
          ' their result goes to the memberValueList/blueByteValue slot.
          If Not valueValidated AndAlso Not materialRowValidated Then
            Dim associatedRows As Query.RowCollection = Nothing
            If elementRow.Helper.TryGetReferencedRows(Libraries.IFC4.Identities.GetJumpAttributeIdentityKey("IfcRelAssociates", "JumpAttribute"), associatedRows) Then
              For Each associatedRow As DataModel.Row In associatedRows
                ' Each association table identity has its own reference shape: single material
                ' references (1, 5, 6, 7, 9, 10) are checked directly, and list or set shapes are
                ' walked item by item. In the single-reference cases Exit For leaves the loop over
                ' associatedRows, ending the search.
                If associatedRow.Table.Identities.Contains("AssociationIdentity1") Then
                  If GetColorBoolean(associatedRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity2") Then
                  Dim memberRows As Query.RowCollection = Nothing
                  If associatedRow.Helper.TryGetReferencedRows("AssociationReference2", memberRows) Then
                    For Each memberRow As DataModel.Row In memberRows
                      ' This Exit For leaves only the member loop; the scan over associatedRows
                      ' goes on, so a later association that also yields a color replaces
                      ' memberValueList and blueByteValue. The same holds for the other list and
                      ' set branches below.
                      If GetColorBoolean(memberRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                    Next
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity3") Then
                  Dim setRow As DataModel.Row = Nothing
                  If associatedRow.Helper.TryGetReferencedRow("AssociationReference3", setRow) Then
                    Dim layerRows As Query.RowCollection = Nothing
                    If setRow.Helper.TryGetReferencedRows("AssociationItems3", layerRows) Then
                      For Each layerRow As DataModel.Row In layerRows
                        Dim layerMaterialRow As DataModel.Row = Nothing
                        If layerRow.Helper.TryGetReferencedRow("AssociationItem3", layerMaterialRow) AndAlso GetColorBoolean(layerMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                      Next
                    End If
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity4") Then
                  Dim constituentRows As Query.RowCollection = Nothing
                  If associatedRow.Helper.TryGetReferencedRows("AssociationReference4", constituentRows) Then
                    For Each constituentRow As DataModel.Row In constituentRows
                      Dim constituentMaterialRow As DataModel.Row = Nothing
                      If constituentRow.Helper.TryGetReferencedRow("AssociationItem4", constituentMaterialRow) AndAlso GetColorBoolean(constituentMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                    Next
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity5") Then
                  Dim referencedMaterialRow As DataModel.Row = Nothing
                  If associatedRow.Helper.TryGetReferencedRow("AssociationReference5", referencedMaterialRow) Then
                    If GetColorBoolean(referencedMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity6") Then
                  Dim referencedMaterialRow As DataModel.Row = Nothing
                  If associatedRow.Helper.TryGetReferencedRow("AssociationReference6", referencedMaterialRow) Then
                    If GetColorBoolean(referencedMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity7") Then
                  Dim referencedMaterialRow As DataModel.Row = Nothing
                  If associatedRow.Helper.TryGetReferencedRow("AssociationReference7", referencedMaterialRow) Then
                    If GetColorBoolean(referencedMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity8") Then
                  Dim profileRows As Query.RowCollection = Nothing
                  If associatedRow.Helper.TryGetReferencedRows("AssociationReference8", profileRows) Then
                    For Each profileRow As DataModel.Row In profileRows
                      Dim profileMaterialRow As DataModel.Row = Nothing
                      If profileRow.Helper.TryGetReferencedRow("AssociationItem8", profileMaterialRow) AndAlso GetColorBoolean(profileMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                    Next
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity9") Then
                  Dim referencedMaterialRow As DataModel.Row = Nothing
                  If associatedRow.Helper.TryGetReferencedRow("AssociationReference9", referencedMaterialRow) Then
                    If GetColorBoolean(referencedMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity10") Then
                  Dim referencedMaterialRow As DataModel.Row = Nothing
                  If associatedRow.Helper.TryGetReferencedRow("AssociationReference10", referencedMaterialRow) Then
                    If GetColorBoolean(referencedMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity11") Then
                  Dim listRows As Query.RowCollection = Nothing
                  If associatedRow.Helper.TryGetReferencedRows("AssociationReference11", listRows) Then
                    For Each listRow As DataModel.Row In listRows
                      Dim listMaterialRow As DataModel.Row = Nothing
                      If listRow.Helper.TryGetReferencedRow("AssociationItem11", listMaterialRow) AndAlso GetColorBoolean(listMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                    Next
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity12") Then
                  Dim usageRow As DataModel.Row = Nothing
                  If associatedRow.Helper.TryGetReferencedRow("AssociationReference12", usageRow) Then
                    Dim usageRows As Query.RowCollection = Nothing
                    If usageRow.Helper.TryGetReferencedRows("AssociationItems12", usageRows) Then
                      For Each usageItemRow As DataModel.Row In usageRows
                        Dim usageMaterialRow As DataModel.Row = Nothing
                        If usageItemRow.Helper.TryGetReferencedRow("AssociationItem12", usageMaterialRow) AndAlso GetColorBoolean(usageMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                      Next
                    End If
                  End If

                ElseIf associatedRow.Table.Identities.Contains("AssociationIdentity13") Then
                  Dim usageRow As DataModel.Row = Nothing
                  If associatedRow.Helper.TryGetReferencedRow("AssociationReference13", usageRow) Then
                    Dim usageRows As Query.RowCollection = Nothing
                    If usageRow.Helper.TryGetReferencedRows("AssociationItems13", usageRows) Then
                      For Each usageItemRow As DataModel.Row In usageRows
                        Dim usageMaterialRow As DataModel.Row = Nothing
                        If usageItemRow.Helper.TryGetReferencedRow("AssociationItem13", usageMaterialRow) AndAlso GetColorBoolean(usageMaterialRow, memberValueList, blueByteValue, colorByteColumnAdded, appearanceMemberColumnAssigned) Then Exit For
                      Next
                    End If
                  End If
                End If
              Next
            End If
          End If

          ' The name cell is written only when a name was found, so rows without one keep an empty
          ' cell in the new column.
          appearanceIdentifier = String.Empty
          If appearanceNameAssigned Then
            row.Cells.Add(tableColumn.Key, appearanceName)
          End If
          ' Color slots are chosen in priority order: representation styles, then material
          ' associations, then representation items; only one override is set per row.
          If valueValidated Then
            appearanceColor = ColorFromCellValues(appearanceValueList)
            ' A missing alpha counts as 0, which ConvertAlphaToTransparency maps to transparency
            ' 1.
            If redValue = Nothing Then redValue = New DataModel.CellValues.DoubleValue(0)
            ' The identifier joins the color's text with the alpha's text, so rows with the same
            ' color and alpha share one entry in Appearances3D.
            appearanceIdentifier = (appearanceColor.ToString & redValue.ToString)
            AddAppearance(o, appearanceIdentifier, appearanceColor, ConvertAlphaToTransparency(redValue.Value))
            row.SetAppearance3DOverride(appearanceIdentifier)
          ElseIf appearanceMemberColumnAssigned Then
            appearanceColor = ColorFromCellValues(memberValueList)
            If blueByteValue = Nothing Then blueByteValue = New DataModel.CellValues.DoubleValue(0)
            appearanceIdentifier = (appearanceColor.ToString & blueByteValue.ToString)
            AddAppearance(o, appearanceIdentifier, appearanceColor, ConvertAlphaToTransparency(blueByteValue.Value))
            row.SetAppearance3DOverride(appearanceIdentifier)
          ElseIf materialRowValidated Then
            appearanceColor = ColorFromCellValues(appearanceByteValueList)
            If greenByteValue = Nothing Then greenByteValue = New DataModel.CellValues.DoubleValue(0)
            appearanceIdentifier = (appearanceColor.ToString & greenByteValue.ToString)
            AddAppearance(o, appearanceIdentifier, appearanceColor, ConvertAlphaToTransparency(greenByteValue.Value))
            row.SetAppearance3DOverride(appearanceIdentifier)
          End If
        Next
      End If
    Next
  End Sub

  ''' <summary>
  ''' Decides the scale from the first decisive channel: a value outside 0..255 gives Gray; a value
  ''' above 1 means byte values used as they are; otherwise all channels are taken as fractions and
  ''' scaled by 255. Example: (0.5, 0.25, 1.0) gives FromArgb(128, 64, 255), because CInt rounds
  ''' 127.5 to the even 128 and 63.75 to 64; (200, 100, 50) is used unchanged. Items 0 to 2 are
  ''' read, which the three-item lists from IfcColourRowColor supply.
  ''' </summary>
  Function ColorFromCellValues(list As DataModel.CellValues.DoubleValueList) As System.Drawing.Color
    'check for percent value with decimal fraction, 0 to 1, or non normalized values 0 to 255
    Dim percentCheck As Boolean = False
    Dim byteRangeCheck As Boolean = False

    ' The loop stops at the first value that settles the case, so in (0.5, 300, 10) the 300 leads
    ' to Gray, while in (1, 0.5, 200) the 200 selects the byte scale.
    For Each b As Double In list.Items
      If b < 0 OrElse b > 255 Then
        percentCheck = True
        Exit For
      ElseIf b > 1 AndAlso b < 256 Then
        byteRangeCheck = True
        Exit For
      End If
    Next
    If percentCheck Then
      Return System.Drawing.Color.Gray
    ElseIf byteRangeCheck Then
      Return System.Drawing.Color.FromArgb(CInt(list.Items(0)), CInt(list.Items(1)), CInt(list.Items(2)))
    Else
      Return System.Drawing.Color.FromArgb(CInt(list.Items(0) * 255), CInt(list.Items(1) * 255), CInt(list.Items(2) * 255))
    End If
  End Function

  ''' <summary>
  ''' Follows MappingSource references recursively while the reached row belongs to a
  ''' MappingIdentity1 or MappingIdentity2 table, and returns the first row outside them; False if a
  ''' MappingSource reference is absent at any step.
  ''' </summary>
  Private Function TryGetMappedRow(row As DataModel.Row, ByRef mappedRow As DataModel.Row) As Boolean
    Dim referencedRow As DataModel.Row = Nothing
    If Not row.Helper.TryGetReferencedRow("MappingSource", referencedRow) Then Return False
    If referencedRow.Table.Identities.Contains("MappingIdentity1") OrElse referencedRow.Table.Identities.Contains("MappingIdentity2") Then
      Return TryGetMappedRow(referencedRow, mappedRow)
    End If
    mappedRow = referencedRow
    Return True
  End Function

  ''' <summary>
  ''' Searches a material row's Styles, then StyleReference, then StyleItems for a StyleIdentity row
  ''' whose color CellValuesFromColorRgbRow can read. On success colorAssigned is set to True and
  ''' the first hit ends the search; colorAssigned is never reset here, so the caller clears it per
  ''' row.
  ''' </summary>
  Private Function GetColorBoolean(row As DataModel.Row, ByRef valueList As DataModel.CellValues.DoubleValueList, ByRef targetValue As DataModel.CellValues.DoubleValue, useByteColor As Boolean, ByRef colorAssigned As Boolean) As Boolean
    Dim memberRows As Query.RowCollection = Nothing
    If Not row.Helper.TryGetReferencedRows("Styles", memberRows) Then Return False

    For Each memberRow As DataModel.Row In memberRows
      Dim appearanceMembers As Query.RowCollection = Nothing
      If memberRow.Helper.TryGetReferencedRows("StyleReference", appearanceMembers) Then
        For Each appearanceMember As DataModel.Row In appearanceMembers
          Dim styleRows As Query.RowCollection = Nothing
          If appearanceMember.Helper.TryGetReferencedRows("StyleItems", styleRows) Then
            For Each styleRow As DataModel.Row In styleRows
              If styleRow.Table.Identities.Contains("StyleIdentity") AndAlso CellValuesFromColorRgbRow(styleRow, useByteColor, valueList, targetValue) Then
                colorAssigned = True
                Return True
              End If
            Next
          End If
        Next
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Scans the given rows for two things independently: a color, taken from the first
  ''' ColourTableIdentity row that yields one, and a layer name, taken from the first row with a
  ''' LayerName string. Both flags are ByRef, so results already set by the caller are kept and not
  ''' searched again; the loop ends as soon as both are set.
  ''' </summary>
  Private Sub GetLayerColorRgb_Assignment(row As DataModel.Row, column As DataModel.ColumnBase, ByRef valueValidated As Boolean, ByRef appearanceNameAssigned As Boolean, ByRef appearanceName As String, ByRef appearanceValueList As DataModel.CellValues.DoubleValueList, ByRef redValue As DataModel.CellValues.DoubleValue, columnRows As Query.RowCollection)
    For Each columnRow As DataModel.Row In columnRows
      If Not valueValidated AndAlso columnRow.Table.Identities.Contains("ColourTableIdentity") Then
        Dim colorRows As Query.RowCollection = Nothing
        If columnRow.Helper.TryGetReferencedRows("ColourRows", colorRows) Then
          If IfcColourRowColor(colorRows, appearanceValueList, redValue) Then
            valueValidated = True
          End If
        End If
      End If
      If Not appearanceNameAssigned AndAlso columnRow.Helper.TryGetString("LayerName", appearanceName) Then
        appearanceNameAssigned = True
      End If
      If valueValidated AndAlso appearanceNameAssigned Then Exit Sub
    Next
  End Sub

  ''' <summary>
  ''' Reads the Styles references of the given row and passes them to GetLayerColorRgb_Assignment;
  ''' if there are none, all ByRef results stay as they were.
  ''' </summary>
  Private Sub SetLayerColorDataInRow_ByTable(row As DataModel.Row, column As DataModel.ColumnBase, columnRow As DataModel.Row, ByRef valueValidated As Boolean, ByRef appearanceNameAssigned As Boolean, ByRef appearanceName As String, ByRef appearanceValueList As DataModel.CellValues.DoubleValueList, ByRef redValue As DataModel.CellValues.DoubleValue)
    Dim columnRows As Query.RowCollection = Nothing
    'check whether there is a value
    If columnRow.Helper.TryGetReferencedRows("Styles", columnRows) Then
      GetLayerColorRgb_Assignment(row, column, valueValidated, appearanceNameAssigned, appearanceName, appearanceValueList, redValue, columnRows)
    End If
  End Sub

  ''' <summary>
  ''' Finds rows of the "Item" table (tableKey) that reference the given row, resolves each
  ''' reference to its row and returns True at the first one whose color can be read. tableKey must
  ''' already hold the key set by Apply2.
  ''' </summary>
  Private Function SetAppearanceColor(o As DataModel.Model, ByRef valueList As DataModel.CellValues.DoubleValueList, ByRef targetValue As DataModel.CellValues.DoubleValue, row As DataModel.Row, useByteColor As Boolean) As Boolean
    Dim referenceValues As DataModel.CellValues.ReferenceValueList = row.ReferencedBy(tableKey)
    For Each referenceValue As DataModel.CellValues.ReferenceValue In referenceValues
      Dim referencedRow As DataModel.Row = Nothing
      If o.Helper.TryGetTableRow(referenceValue, referencedRow) AndAlso CellValuesFromColorRgbRow(referencedRow, useByteColor, valueList, targetValue) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Follows ColourReference1 and then ColourReference2 to colour rows and reads them with
  ''' IfcColourRowColor. With useByteColor only a color whose alpha is above 0 is accepted; a
  ''' rejected candidate has still written its values into valueList and target, so callers rely on
  ''' them only after True.
  ''' </summary>
  Private Function CellValuesFromColorRgbRow(appearanceMember As DataModel.Row, useByteColor As Boolean, ByRef valueList As DataModel.CellValues.DoubleValueList, ByRef target As DataModel.CellValues.DoubleValue) As Boolean
    Dim memberRows As Query.RowCollection = Nothing
    If Not appearanceMember.Helper.TryGetReferencedRows("ColourReference1", memberRows) Then Return False

    For Each memberRow As DataModel.Row In memberRows
      Dim colorRows As Query.RowCollection = Nothing
      If memberRow.Helper.TryGetReferencedRows("ColourReference2", colorRows) AndAlso IfcColourRowColor(colorRows, valueList, target) Then
        If useByteColor Then
          If target.Value > 0 Then Return True
        Else
          Return True
        End If
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Alpha inside 0..1 becomes transparency 1 minus alpha, e.g. 0.25 gives 0.75 and 1 gives 0; any
  ''' value above 1 or below 0 gives transparency 1.
  ''' </summary>
  Private Function ConvertAlphaToTransparency(alpha As Double) As DataCube.ReferenceGeometry.Transparency
    Dim value As DataCube.ReferenceGeometry.Transparency
    If alpha > 1 Then
      value = New DataCube.ReferenceGeometry.Transparency(1)
    Else
      If alpha < 0 Then
        value = New DataCube.ReferenceGeometry.Transparency(1)
      Else
        value = New DataCube.ReferenceGeometry.Transparency(1 - alpha)
      End If
    End If
    Return value
  End Function

  ''' <summary>
  ''' The first appearance registered under an identifier is kept; later calls with the same
  ''' identifier change nothing.
  ''' </summary>
  Private Sub AddAppearance(o As DataModel.Model, identifier As String, color As System.Drawing.Color, transparency As DataCube.ReferenceGeometry.Transparency)
    If Not o.Cube.Appearances3D.ContainsKey(identifier) Then
      o.Cube.Appearances3D.Add(identifier, color, transparency)
    End If
  End Sub

  ''' <summary>
  ''' Looks through IfcColourRgb rows, their ItemsIfcColourRgb references and the referenced
  ''' ColourValues row for a complete red, green and blue triple. The first complete triple wins: a
  ''' new three-item list replaces appearanceValueList, and alpha is taken from the colour row or
  ''' set to 0 when absent. A row missing any one channel is skipped, and on False the ByRef
  ''' arguments are left unchanged.
  ''' </summary>
  Private Function IfcColourRowColor(colorRowList As Query.RowCollection, ByRef appearanceValueList As DataModel.CellValues.DoubleValueList, ByRef alphaValue As DataModel.CellValues.DoubleValue) As Boolean
    Dim colorRow As DataModel.Row
    Dim rgbRow As DataModel.Row
    Dim redValue As DataModel.CellValues.DoubleValue
    Dim blueValue As DataModel.CellValues.DoubleValue

    For Each row As DataModel.Row In colorRowList
      If row.Table.Identities.Contains("IfcColourRgb") Then
        Dim colorRows As Query.RowCollection = Nothing
        If row.Helper.TryGetReferencedRows("ItemsIfcColourRgb", colorRows) Then
          For Each colorRow In colorRows
            If colorRow.Table.Identities.Contains("ColourIdentity1") OrElse colorRow.Table.Identities.Contains("ColourIdentity2") Then
              rgbRow = Nothing
              If colorRow.Helper.TryGetReferencedRow("ColourValues", rgbRow) Then
                redValue = Nothing
                Dim greenValue As DataModel.CellValues.DoubleValue = Nothing
                blueValue = Nothing
                If rgbRow.Helper.TryGetDoubleValue("IfcColourRgb_Red_1", redValue) AndAlso rgbRow.Helper.TryGetDoubleValue("IfcColourRgb_Green_2", greenValue) AndAlso rgbRow.Helper.TryGetDoubleValue("IfcColourRgb_Blue_3", blueValue) Then
                  appearanceValueList = New DataModel.CellValues.DoubleValueList(3)
                  appearanceValueList.AddItem(redValue.Value)
                  appearanceValueList.AddItem(greenValue.Value)
                  appearanceValueList.AddItem(blueValue.Value)
                  If Not colorRow.Helper.TryGetDoubleValue("AlphaValue", alphaValue) Then alphaValue = New DataModel.CellValues.DoubleValue(0)
                  Return True
                End If
              End If
            End If
          Next
        End If
      End If
    Next
    Return False
  End Function
End Class
End Namespace
