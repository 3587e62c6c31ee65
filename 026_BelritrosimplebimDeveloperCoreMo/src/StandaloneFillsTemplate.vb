' Flags door and window rows in an IFC2x3 model with two boolean columns. One marks fills whose
' void relation leads to no element assembly. The other marks fills whose related element also
' turns up through a containment-and-opening path. ApplyToModel checks that the assembly and
' opening tables exist, creates the two identities, and hands each non-empty door and window table
' to checkFillBehindOpening. Both calls share one counter passed by reference, so the report gives
' one total for doors and windows together.
Option Explicit On
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Public Class StandaloneFillsTemplate

    ''' <summary>
    ''' Both public and friend overloads reduce to ApplyToModel; this one takes the model behind a
    ''' view.
    ''' </summary>
    Public Sub Apply(ByVal modelView As DataCube.DataModelView.ModelView)
        Call ApplyToModel(modelView.Model)
    End Sub
    Friend Sub Apply(ByVal o As Model)
        Call ApplyToModel(o)
    End Sub
    Private Sub ApplyToModel(ByVal o As Model)
        Dim tblAggregates As Table
        Dim tblOpening As Table

        Dim identStandaloneFill As Identification.SemanticIdentity
        Dim identOfCheckIfFillIsBehindOpening As Identification.SemanticIdentity
        ' Running total of flagged fills; it starts at zero, and each checkFillBehindOpening call
        ' adds to it without any reset between doors and windows.
        Dim FillsStandalone As Integer

        ' Without the assembly or opening table nothing is written and nothing is reported, not
        ' even the zero-count message.
        If Not o.Tables.Contains(IFC2x3.Identities.GetEntityIdentityKey("IfcElementAssembly")) Then
            Exit Sub
        End If
        tblAggregates = o.Tables.Item(IFC2x3.Identities.GetEntityIdentityKey("IfcElementAssembly"))

        If Not o.Tables.Contains(IFC2x3.Identities.GetEntityIdentityKey("IfcOpeningElement")) Then
            Exit Sub
        End If
        tblOpening = o.Tables.Item(IFC2x3.Identities.GetEntityIdentityKey("IfcOpeningElement"))

        ' The same two identities serve both the door and window checks, so both tables get
        ' columns with matching keys; their IfcLayer metadata is set before any column is created
        ' from them.
        identStandaloneFill = DC.Identities.GetIdentity("IfcLayer.Fills.WasMapped", o)
        identStandaloneFill.Metadata.SetItem("IfcLayer")
        identOfCheckIfFillIsBehindOpening = DC.Identities.GetIdentity("HasWasMapped", o)
        identOfCheckIfFillIsBehindOpening.Metadata.SetItem("IfcLayer")

        If o.Tables.Contains(IFC2x3.Identities.GetEntityIdentityKey("IfcDoorStandardCase")) Then
            Dim tblDoor As Table = o.Tables.Item(IFC2x3.Identities.GetEntityIdentityKey("IfcDoorStandardCase"))

            If tblDoor.Rows.Count > 0 Then
                checkFillBehindOpening(tblDoor, tblAggregates, tblOpening, identOfCheckIfFillIsBehindOpening, identStandaloneFill, FillsStandalone)
            End If
        End If

        If o.Tables.Contains(IFC2x3.Identities.GetEntityIdentityKey("IfcWindowStandardCase")) Then
            Dim tblWindow As Table = o.Tables.Item(IFC2x3.Identities.GetEntityIdentityKey("IfcWindowStandardCase"))

            If tblWindow.Rows.Count > 0 Then
                checkFillBehindOpening(tblWindow, tblAggregates, tblOpening, identOfCheckIfFillIsBehindOpening, identStandaloneFill, FillsStandalone)
            End If
        End If

        ' For example, 3 flagged doors and 2 flagged windows report "Identified 5 standalone
        ' Fills."; the closing message below follows in either case.
        If (FillsStandalone) = 0 Then
            Call Core.Application.ReportInformation("No elements were found for missing fill.")
        Else
            Call Core.Application.ReportInformation(String.Format("Identified {0} standalone Fills.", FillsStandalone))
        End If
        Call Core.Application.ReportInformation("Missing relation between fills end openings identified")

    End Sub
    ''' <summary>
    ''' Writes both boolean cells on every row of tblFills and adds one to FillsStandalone per row
    ''' marked standalone. Existing columns with these identities are reused, otherwise they are
    ''' created first.
    ''' </summary>
    Private Sub checkFillBehindOpening(tblFills As Table, tblAggregates As Table, tblOpening As Table, _
                                       identOfCheckIfFillIsBehindOpening As Identification.SemanticIdentity, _
                                       identStandaloneFill As Identification.SemanticIdentity, _
                                       ByRef FillsStandalone As Integer)

        Dim jumpPaths As Query.RowCollection = Nothing
        Dim jumpPaths2 As Query.RowCollection = Nothing

        Dim colOpeningFills As ColumnBase = Nothing
        Dim colOpeningFillsVoid As ColumnBase = Nothing

        If tblFills.TryGetColumn(identStandaloneFill, colOpeningFills) = False Then
            colOpeningFills = tblFills.Columns.Add(identStandaloneFill, Columns.ColumnType.Boolean)
        End If

        If tblFills.TryGetColumn(identOfCheckIfFillIsBehindOpening, colOpeningFillsVoid) = False Then
            colOpeningFillsVoid = tblFills.Columns.Add(identOfCheckIfFillIsBehindOpening, Columns.ColumnType.Boolean)
        End If

        Dim relRelatedBuildingElementKey As String = IFC2x3.Identities.GetJumpAttributeIdentityKey("IfcRelFillsElement", "IfcDoor.FillsVoids")
        Dim relRelatedBuildingElementColumn As ColumnBase = tblFills.Columns.Item(relRelatedBuildingElementKey)

        Dim aggregateKey As String = IFC2x3.Identities.GetJumpAttributeIdentityKey("IfcElementAssembly", "IfcRelAggregates.RelatedObjects")
        Dim AggregateColumn As ColumnBase = tblAggregates.Columns.Item(aggregateKey)

        Dim relPlacesObjectColumn As ColumnBase = tblAggregates.Columns.Item("IfcRelContainedInSpatialStructure.ContainsElements")
        Dim relRelatingOpeningElementColumn As ColumnBase = tblOpening.Columns.Item("IfcOpeningElement.Fills")
        Dim relRelatedBuildingElement As ColumnBase = tblOpening.Columns.Item("RelatedBuildingElement")

        ' Only these two lookups are guarded; if either is missing the method leaves before
        ' touching any row, so the table may keep the new columns with no cells and adds nothing
        ' to the count.
        If relRelatedBuildingElementColumn Is Nothing OrElse _
           AggregateColumn Is Nothing Then
            Call Core.Application.ReportWarning("Internal error. Could not find necessary column in Aggregate table.")
            Exit Sub
        End If

        For Each row As DataModel.Row In tblFills.Rows

            ' A row counts as standalone until some row reached through its void relation has at
            ' least one aggregate reference; a row with no void references stays standalone. For
            ' example, a door referencing two rows, the second with one aggregate reference, ends
            ' False and is not counted.
            Dim addFillsColumn As Boolean = True
            Dim addIsBehindColumn As Boolean = False

            If row.Helper.TryGetReferencedRows(relRelatedBuildingElementColumn, jumpPaths) Then
                For Each referencedRow As DataModel.Row In jumpPaths

                    If referencedRow.Helper.TryGetReferencedRows(AggregateColumn, jumpPaths2) Then
                        For Each element As DataModel.Row In jumpPaths2
                            addFillsColumn = False
                            Dim jumpPath1 As DataModel.Row = Nothing
                            Dim jumpPath2 As DataModel.Row = Nothing
                            Dim jumpPath3 As Query.RowCollection = Nothing
                            ' Follows a three-step chain from the referenced row; the behind flag
                            ' is set when any row at its end has the same Reference as the current
                            ' aggregate row. If any step finds nothing, this element leaves the
                            ' flag unchanged.
                            If referencedRow.Helper.TryGetReferencedRow(relPlacesObjectColumn, jumpPath1) AndAlso _
                               jumpPath1.Helper.TryGetReferencedRow(relRelatingOpeningElementColumn, jumpPath2) AndAlso _
                               jumpPath2.Helper.TryGetReferencedRows(relRelatedBuildingElement, jumpPath3) Then
                                For Each element1 As DataModel.Row In jumpPath3
                                    If element1.Reference = element.Reference Then
                                        addIsBehindColumn = True
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If

            ' Both flags are written on every row, so rows that fail a test get an explicit False
            ' cell rather than none.
            If addFillsColumn = True Then
                row.Cells.Add(colOpeningFills.Key, True)
                FillsStandalone = FillsStandalone + 1
            Else
                row.Cells.Add(colOpeningFills.Key, False)
            End If
            If addIsBehindColumn = True Then
                row.Cells.Add(colOpeningFillsVoid.Key, True)
            Else
                row.Cells.Add(colOpeningFillsVoid.Key, False)
            End If
        Next
    End Sub

End Class
