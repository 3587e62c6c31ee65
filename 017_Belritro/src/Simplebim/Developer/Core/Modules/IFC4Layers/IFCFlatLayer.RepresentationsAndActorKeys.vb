' Enriches rows of the flat IFC layer's model during loading. One routine shortens a text cell on
' each IfcWall row and skips any row whose read or trim fails. Another walks every table
' classified under the reference-system hierarchy, except those whose identities include
' R_Referencesystem itself, and follows each row's UsedIn references to other rows. The geometry
' actor keys of each referenced row and of every row above it through Aggregates are gathered
' without duplicates and added to the referring row's reference geometry.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.ModelItemAttributes
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.MathLib
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Units
Namespace simplebim.Developer.Core.Modules.IFC4Layers
Partial Public NotInheritable Class IFCFlatLayer
    Implements ILayerModule
    Implements IWithProgressReporting
    Implements IWithModuleConfiguration
    ''' <summary>
    ''' Attached as-is to each column passed to AddSemanticClassificationReference.
    ''' </summary>
    Private _semanticClassifications As SemanticClassification
    Private Sub Load4IfcClassificationHierarchy(model As Model)
        Dim col As ColumnBase = Nothing
        Dim shortText As String = Nothing, fullText As String = Nothing
        Dim tbl As Table = Nothing
        ' Only the IfcWall table is processed; without it the method returns and the model stays
        ' unchanged.
        tbl = model.Tables(TableIdentity.IfcWall.Key)
        If tbl Is Nothing Then
            Exit Sub
        End If
        For Each rw As Row In tbl.Rows
            Try
                ' The identity, and so the column, is resolved again for each row; if the table
                ' lacks that column, every row is passed over.
                Dim identity As IdentityBase = DC.Identities.GetIdentity("", model)
                col = tbl.Columns(identity.Key)
                If col IsNot Nothing Then
                    Dim c As Cell = rw.Cells(col.Key)
                    If c.HasValue Then
                        ' A value that is not a StringValue makes the cast throw, and the Catch
                        ' skips the row.
                        fullText = CType(c.Value, StringValue).Value
                        If fullText.StartsWith("") Then
                            ' Drops the first three characters. A shorter text throws, and the
                            ' Catch below moves on to the next row.
                            shortText = fullText.Substring(3)
                            If shortText.Contains("") Then
                                shortText = shortText.Substring(0, shortText.IndexOf(""))
                                ' Stores the trimmed text under the same column key it was read
                                ' from.
                                rw.Cells.Add(col.Key, shortText)
                            End If
                        End If
                    End If
                End If
                Continue For
            Catch ex As Exception
                Continue For
            End Try
        Next
    End Sub
    Private Sub GetReferenceToSpatialRefToOther(model As Model)
        Dim classKey As String = IFC4.Classifications.GetInheritanceHierarchyKey(TableClassification.R_Referencesystem.Key)
        For Each tbl As Table In model.Tables
            If Not tbl.Classifications.Contains(classKey) OrElse tbl.Identities.Contains(TableClass.R_Referencesystem) Then
                Continue For
            End If
            Call LoadGraphicalRepresentation(tbl)
        Next tbl
    End Sub
    Private Overloads Sub LoadGraphicalRepresentation(tbl As Table)
        Dim colReference As ReferenceListColumn = Nothing
        Dim classIdentity As SemanticIdentity = Nothing
        classIdentity = DC.Identities.GetIdentity(ClassificationIdentity.UsedIn, tbl.Model)
        ' Tables without a UsedIn column are left untouched.
        If Not tbl.Columns.Contains(classIdentity.Key) Then
            Exit Sub
        End If
        ' Any column type other than ReferenceListColumn makes CType throw, and nothing here
        ' catches it.
        colReference = CType(tbl.Columns(classIdentity.Key), ReferenceListColumn)
        For Each rw As Row In tbl.Rows
            Dim c As Cell = rw.Cells(colReference.Key)
            ' Only cells whose status is Value are read; rows with other statuses gain no actor
            ' keys.
            If c.Status = CellStatus.Value Then
                Dim val As ReferenceValueList = CType(c.Value, ReferenceValueList)
                For Each v As ReferenceValue In val
                    ' References that resolve to no row are skipped.
                    Dim refRow As Row = tbl.Model.Helper.GetTableRow(v)
                    If refRow IsNot Nothing Then
                        Dim ak As New ActorKeyCollection
                        LoadGeometryActorKey(refRow, ak)
                        ' Example: if the referenced row holds keys k1 and k2 and its aggregate
                        ' parent holds k2 and k3, ak ends with k1, k2, k3, and those three are
                        ' added to this row.
                        If ak.Count > 0 Then
                            For Each ako As ActorKey In ak
                                rw.ReferenceGeometry.AddActor(ako)
                            Next
                        End If
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Seeds out with the row's own actor keys, then extends it with those of its aggregate
    ''' parents; the same collection grows across the whole walk, and the Contains check keeps each
    ''' key once.
    ''' </summary>
    Private Sub LoadGeometryActorKey(Row As Row, ByRef out As ActorKeyCollection)
        'Aktorschlüssel aufnehmen
        For Each a As ActorKey In Row.ReferenceGeometry.ActorKeys
            If Not out.Contains(a) Then
                out.Add(a)
            End If
        Next
        'Rekursion auslösen
        AggregateGeometryActorKey(Row, out)
    End Sub
    Private Sub AggregateGeometryActorKey(row As Row, ByRef out As ActorKeyCollection)
        Dim col As ColumnBase = Nothing
        col = row.Table.Columns(RelationshipIdentity.Aggregates.Key)
        Dim rc As RowCollection = Nothing
        ' Follows the Aggregates column to the referenced rows, adding each one's keys and then
        ' recursing from it, so the chain above the starting row is gathered depth first. A table
        ' without an Aggregates column, or a row with no referenced rows, ends that branch.
        If col IsNot Nothing AndAlso row.Helper.TryGetReferencedRows(col.Key, rc) Then
            'Bei Referenzen -> nächste Table aufrufen [Rekursion]
            For Each parentRow As Row In rc
                For Each ak As ActorKey In parentRow.ReferenceGeometry.ActorKeys
                    If Not out.Contains(ak) Then
                        out.Add(ak)
                    End If
                Next
                AggregateGeometryActorKey(parentRow, out)
            Next
        End If
    End Sub
    Private Sub AddSemanticClassificationReference(col As ColumnBase)
        ' A Nothing column is ignored instead of raising an error.
        If col IsNot Nothing Then
            col.Classifications.Add(_semanticClassifications)
        End If
    End Sub
End Class
End Namespace
