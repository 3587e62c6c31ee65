' Adds or removes the no-geometry classification on rows that have no reference geometry with
' actors. In row-owner tables every in-scope row is checked. In table-owner tables a row is
' checked only when its owner-reference column points at a row in a row-owner table. Tables with
' neither classification are left alone, and RowHasReferenceGeometry decides what counts as
' geometry on both paths.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.CubeModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Math.Common

' Members of ModelviewHelper that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace ModelView
Public Class ModelviewHelper

    ''' <summary>
    ''' With add False, the same rows lose the classification that add True gives them.
    ''' </summary>
    Public Shared Sub UpdateNoGeometry(ByVal add As Boolean, ByVal model As DataModelView.ModelView)
        Dim nothingClassification As ClassificationBase = Classifications.GetClassificationIdentity(Classifications.KEY_SIMPLEBIM_NOGEOMETRY_IN, model.Cube)
        Dim rowOwnerClassification As ClassificationBase = model.Cube.Classifications(Belritro.Simplebim.Developer.Core.Libraries.IFC4.Classifications.
                                                                                          GetInheritanceHierarchyKey(DcIdentities.RowOwner))
        Dim tableOwnerClassification As ClassificationBase = Classifications.GetClassificationIdentity(TableOwner.
                                                                                                           ToStringID, model.Model)
        Dim rowReferenceOwner As IdentityBase = Identities.GetIdentity(Data.Owner.ToStringID, model.Model)
        For Each tableView In model.InScopeTables
            If tableView.Classifications.Contains(rowOwnerClassification.Key) Then
                For Each rowView In tableView.InScopeRows
                    If Not RowHasReferenceGeometry(rowView) Then
                        If add Then
                            tableView.RowClassifications.Add(nothingClassification, rowView)
                        Else
                            tableView.RowClassifications.Remove(nothingClassification, rowView)
                        End If
                    End If
                Next
            ElseIf tableView.Classifications.Contains(tableOwnerClassification.Key) Then
                Dim rowReferenceOwnerColumn As DataModel.ColumnBase = Nothing
                ' A table-owner table without the owner-reference column is skipped entirely.
                If tableView.ModelTable.TryGetColumn(rowReferenceOwner, rowReferenceOwnerColumn) Then
                    For Each rowView In tableView.InScopeRows
                        Dim refRow As DataModel.Row = Nothing
                        ' Rows whose reference cannot be read, or whose referenced row's table is
                        ' not a row-owner table, are left as they are.
                        If Not rowView.ModelRow.Helper.TryGetReferencedRow(rowReferenceOwnerColumn, refRow) OrElse
                           Not refRow.Table.Classifications.Contains(rowOwnerClassification.Key) Then
                            Continue For
                        End If
                        If Not RowHasReferenceGeometry(rowView) Then
                            If add Then
                                tableView.RowClassifications.Add(nothingClassification, rowView)
                            Else
                                tableView.RowClassifications.Remove(nothingClassification, rowView)
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when either the 3D or the 2D reference geometry has at least one actor;
    ''' geometry that is present but has zero actors counts as none. For example, a row with 2D
    ''' geometry of 0 actors and no 3D geometry returns False.
    ''' </summary>
    Private Shared Function RowHasReferenceGeometry(ByVal row As RowView) As Boolean
        If row.HasReferenceGeometry3D Then
            If row.ModelRow.ReferenceGeometry3D.ActorCount > 0 Then
                Return True
            End If
        End If
        If row.HasReferenceGeometry2D Then
            If row.ModelRow.ReferenceGeometry2D.ActorCount > 0 Then
                Return True
            End If
        End If
        Return False
    End Function


End Class
End Namespace
