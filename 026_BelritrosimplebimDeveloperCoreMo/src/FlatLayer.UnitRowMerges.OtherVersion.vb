' Gathers unit rows into the tables that refer to them. MergeTo visits each table classified under
' the unit-discipline inheritance hierarchy and reads its jump-attribute column. For each
' reference in that column, it resolves the referenced row and passes the referencing row and that
' row to MergeReferencedRow. MergeReferencedRow picks a merge routine from the referenced table's
' identities or classifications. Referenced tables that are themselves in the hierarchy have their
' own references followed recursively, with C set to True. Afterwards MergeTo converts the
' IfcProject table back to the table type it had before the loop, when the model allows that.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Progress

' Members of FlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Partial Public NotInheritable Class FlatLayer

    ''' <summary>
    ''' s is the referencing row that receives the merged values and rx is the row it points to. C
    ''' is False when called from MergeTo and True on recursion, and is passed through unchanged to
    ''' the merge routine chosen.
    ''' </summary>
    Private Sub MergeReferencedRow(ByVal s As Row, ByVal rx As Row, ByVal C As Boolean, ByVal m As Model)
        Dim s3c As ColumnBase
        Dim c3 As Cell
        Dim r3i As Row
        Dim s3 As Table
        Dim trx As Table
        Dim SJRC As String
        Dim sourceColumn As ColumnBase
        Dim refs As CellValues.ReferenceValueList

        ' These start as Nothing so that the ByRef TryGetColumn call and the later branches read a
        ' defined value when their column or cell is absent.
        s3c = Nothing
        r3i = Nothing
        c3 = Nothing
        s3 = s.Table
        trx = rx.Table

        'Look for the source attribute in the referenced table
        sourceColumn = trx.Columns(Libraries.IFC2x3.Identities.GetJumpAttributeIdentityKey("jumpSourceTable", "jumpSourceColumn"))
        ' SJRC has three outcomes: empty when the referenced table has no jump-source column, "No
        ' values found" when the cell is not valid, and otherwise the cell's text.
        If sourceColumn IsNot Nothing Then
            With rx.Cells(sourceColumn.Key)
                If .Status = CellStatus.Valid Then
                    ' A valid cell of this column must hold a StringValue; any other value type
                    ' makes CType throw InvalidCastException.
                    SJRC = CType(.Value, CellValues.StringValue).Value
                Else
                    SJRC = "No values found"
                End If
            End With
        Else
            SJRC = ""
        End If

        ' The tests run in order and only the first match merges, so a table that carries several
        ' of these keys goes to the earliest branch.
        If trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            MergeLabeledRow(s3, s, trx, rx, SJRC, C, m)
        ElseIf trx.Classifications.Contains(Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey(FlatDataScope.unitDiscipline)) Then
            ' The classifications are copied onto s before the nested references are followed, so
            ' every row merged by the recursion lands in the same s.
            ApplyClassifications(s, rx, m)
            If trx.TryGetColumn("", s3c) Then
                c3 = rx.Cells(s3c.Key)
                If c3.Status = CellStatus.Valid Then
                    refs = CType(c3.Value, CellValues.ReferenceValueList)
                    ' Each referenced row is merged into the same s with C set to True; the
                    ' recursion ends only when a reached table falls outside this branch.
                    For Each r3i In refs.Rows(m)
                        MergeReferencedRow(s, r3i, True, m)
                    Next
                End If
            End If
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            MergeLabeledValueRow(s3, s, trx, rx, SJRC, C, m)
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(IFCEntities.IfcSIUnit)) Then
            MergeSIUnitRow(s3, s, trx, rx, C, m)
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(IFCEntities.IfcConversionBasedUnit)) Then
            MergeConversionBasedUnitRow(s3, s, trx, rx, C, m)
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            MergeAssociatedRow(s3, s, trx, rx, C, m)
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            MergeRelatedRow(s3, s, trx, rx, C, m)
        End If
    End Sub

    Private Sub MergeSIUnitRow(ByVal source As Table, ByVal s As Row, ByVal rxTable As Table, ByVal rXi As Row, ByVal C As Boolean, ByVal m As Model)
        'Go through all unit scopes and put them in the resulting table
        MergeUnitScope(source, s, rxTable, rXi, Libraries.IFC2x3.Identities.Extent, Libraries.IFC2x3.Identities.LengthScope, C, m)
        ' The three Extent calls differ only in the scope identity (length, area, volume), so each
        ' scope is merged from the same unit row into s in turn.
        MergeUnitScope(source, s, rxTable, rXi, Libraries.IFC2x3.Identities.Extent, Libraries.IFC2x3.Identities.AreaScope, C, m)
        MergeUnitScope(source, s, rxTable, rXi, Libraries.IFC2x3.Identities.Extent, Libraries.IFC2x3.Identities.VolumeScope, C, m)
        MergeUnitScope(source, s, rxTable, rXi, "", "", C, m)
    End Sub

    Private Sub MergeTo(ByVal m As Model)
        Dim s3 As ColumnBase
        Dim pr As CellValues.ReferenceValue
        Dim row4 As Row
        Dim tx As Table
        Dim DK As ClassificationKey
        Dim StrTT As String
        Dim c As Cell
        Dim r2v As CellValues.ReferenceValueList
        Dim o As Table
        Dim tt As TableType
        Dim CS As ClassificationBase
        Dim HierarchyName As String

        s3 = Nothing
        row4 = Nothing
        ' The IfcProject table type is recorded before any merge runs, because the merges may
        ' change it and the check after the loop compares against this value.
        o = m.Tables(Libraries.IFC2x3.Identities.GetEntityIdentityKey(IFCEntities.IfcProject))
        tt = o.TableType
        HierarchyName = Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey(FlatDataScope.unitDiscipline)
        CS = m.Cube.Classifications(HierarchyName)
        ' DK is the key of the unit-discipline hierarchy classification; only tables carrying it
        ' are visited below.
        DK = CS.Key

        For Each tx In m.Tables
            If (tx.Classifications).Contains(DK) Then
                'Report progress
                RaiseEvent ProgressInfoChanged(String.Format(" Table: {0}", tx.Name))

                StrTT = Libraries.IFC2x3.Identities.GetJumpAttributeIdentityKey("jumpSourceTable", "jumpSourceColumn")

                ' Tables that lack the jump-attribute column are skipped without raising an error.
                If tx.TryGetColumn(StrTT, s3) Then
                    For Each c In s3.Cells
                        ' Only valid cells are read, and their value must be a ReferenceValueList
                        ' or the CType throws.
                        If (c.Status = CellStatus.Valid) Then
                            r2v = CType((c).Value, CellValues.ReferenceValueList)
                            For Each pr In r2v
                                ' A reference whose row cannot be resolved in m is skipped without
                                ' a message.
                                If pr.TryGetRow(m, row4) Then
                                    ' c.Row is the referencing row, so merged values go into the
                                    ' row of the table being visited; top-level merges pass C as
                                    ' False.
                                    MergeReferencedRow(c.Row, row4, False, m)
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Next

        'Assign global unit code to IfcProject
        o = m.Tables(Libraries.IFC2x3.Identities.GetEntityIdentityKey(IFCEntities.IfcProject))
        ' If the type changed but CanConvertTo refuses the conversion, the table keeps its new
        ' type and no error is raised.
        If o.TableType <> tt Then
            If m.Tables.CanConvertTo(o, tt) Then
                m.Tables.ConvertTo(o, tt)
            End If
        End If
    End Sub

End Class
