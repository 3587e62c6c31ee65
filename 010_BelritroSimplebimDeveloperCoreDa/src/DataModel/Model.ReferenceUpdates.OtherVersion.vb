' Registers each resolved ReferenceValue with the table or row it points at, so that the target
' knows which cell refers to it. Both methods skip unresolved references and share a ByRef
' lastRemRefTable. That variable caches the table found by the previous call, so the caller passes
' the same variable across a run of calls, starting from Nothing. The loaded-model path validates
' the row through ValidateRowReference and records the cell on the table. The new-model path
' checks the flags of the table and row itself and records the cell on the row.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Units

#End Region

Namespace DataModel
    Partial Public NotInheritable Class Model

        Friend Sub UpdateReferenceInLoadedModel(ByVal refVal As ReferenceValue, tableIdx As Integer, rowIdx As Integer, colIdx As Integer, ByRef lastRemRefTable As Table)
            ' Unresolved references have nothing to update.
            If refVal.IsUnresolved Then
                Exit Sub
            End If

            ' Reuse the table of the previous reference when it is still valid and the same one.
            Dim refTab As Table
            ' The cached table is reused only when it is not deleted and its TableIndex equals the
            ' reference's. For example, if the previous table has index 3, a reference to table 3
            ' reuses it, while a reference to table 5 looks up Tables(5).
            If lastRemRefTable Is Nothing Then
                refTab = Me.Tables(refVal.TableIndex)
            ElseIf lastRemRefTable.IsDeleted Then
                refTab = Me.Tables(refVal.TableIndex)
            ElseIf lastRemRefTable.TableIndex <> refVal.TableIndex Then
                refTab = Me.Tables(refVal.TableIndex)
            Else
                refTab = lastRemRefTable
            End If

            Dim isValid As Boolean
            ' With UseUnsafeRowReferences set, no invalid reference is reported and the row is
            ' never checked, but the table is still tested below for Nothing and deletion.
            If UseUnsafeRowReferences Then
                isValid = True
            Else
                ' Both names are passed as Nothing, so FormatRowReference takes its empty-name
                ' branch for any report.
                isValid = ValidateRowReference(refTab, refVal.RowIndex, Nothing, Nothing)
            End If

            If isValid Then
                If refTab IsNot Nothing Then
                    If Not refTab.IsDeleted Then
                        ' Tables with a table name column store the referenced row index and the
                        ' column. Other tables record only the referencing table and row.
                        If refTab.HasTableNameColumn Then
                            refTab.ReferencingCells.Add(refVal.RowIndex, tableIdx, rowIdx, colIdx)
                        Else
                            refTab.AddReferencingCell(tableIdx, rowIdx)
                        End If
                    End If
                End If
            End If

            ' The cache is updated even when the table was Nothing or deleted. The next call then
            ' falls into the Nothing or IsDeleted branch and looks the table up again.
            lastRemRefTable = refTab
        End Sub

        Friend Sub UpdateReferenceInNewModel(ByVal refValue As ReferenceValue, tableIdx As Integer, rowIdx As Integer, colIdx As Integer, isListReference As Boolean, ByRef lastRemRefTable As Table)
            ' Unresolved references have nothing to update.
            If refValue.IsUnresolved Then
                Exit Sub
            End If

            ' Reuse the table of the previous reference when it is still valid and the same one.
            Dim output As Table
            If lastRemRefTable Is Nothing Then
                output = Me.Tables(refValue.TableIndex)
            ElseIf lastRemRefTable.IsDeleted Then
                output = Me.Tables(refValue.TableIndex)
            ElseIf lastRemRefTable.TableIndex <> refValue.TableIndex Then
                output = Me.Tables(refValue.TableIndex)
            Else
                output = lastRemRefTable
            End If

            ' Unlike the loaded-model path, read-only tables and tables without a table name
            ' column get no registration here.
            If output IsNot Nothing AndAlso Not output.IsDeleted AndAlso Not output.IsReadOnly AndAlso output.HasTableNameColumn Then
                Dim referencedRow = output.Rows(refValue.RowIndex)
                ' Deleted or hidden rows are skipped silently, with no invalid-reference report.
                If referencedRow IsNot Nothing AndAlso Not referencedRow.IsDeleted AndAlso Not referencedRow.IsHidden Then
                    referencedRow.AddReferencingCell(tableIdx, rowIdx, colIdx, isListReference)
                End If
            End If

            lastRemRefTable = output
        End Sub

End Class

End Namespace
