' Decides for each row and column whether a cell is exported, and passes the cell's type name to
' WriteCellWithIdentity when the cell holds a value. ProcessFilteredCell filters by the focus
' columns and routes flat-identity columns through ProcessAttribute first. ProcessCell accepts IFC
' columns only and has no focus filter. Both end in WriteCellWithIdentity, which writes only when
' the column maps to an IFC identity for _ifcVersion.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

#Region "Private methods"

    ''' <summary>
    ''' Columns missing from inFocusColumns are skipped, except IFC columns that IsSpecialColumnType
    ''' accepts.
    ''' </summary>
    Private Sub ProcessFilteredCell(ByVal instanceId As Long, ByVal typeId As Long, ByVal row As Row, ByVal column As ColumnBase, ByVal inFocusColumns As Dictionary(Of ColumnKey, Boolean))

        Dim typeName = String.Empty
        If IsColumnValidForRow(column, row) Then
            If Not IsRowColumnIncluded(row, column) Then Exit Sub
            If HasWarnings AndAlso IsMainTableLabel(row, column) Then Exit Sub
            If IsMainTableLabel(row, column) Then Exit Sub

        ElseIf HasFlatIdentity(column) Then
            If inFocusColumns.ContainsKey(column.Key) = False Then Exit Sub
            ' A True result from ProcessAttribute means the cell is not written through the path
            ' below.
            If ProcessAttribute(instanceId, typeId, row, column) Then Exit Sub
        ElseIf IsIfcColumn(column) Then
            If Not IsSpecialColumnType(column) Then
                If inFocusColumns.ContainsKey(column.Key) = False Then Exit Sub
            Else
                If IsRelevantColumn(column) Then Exit Sub
            End If
        Else
            ' A column that fits none of the three branches is never written.
            Exit Sub
        End If

        ' typeName stays empty unless the cell's status is Value.
        If row.Cells(column.Key).Status = CellStatus.Value Then
            Dim cell = row.Cells(column.Key)
            typeName = cell.TypeName
        End If

        WriteCellWithIdentity(instanceId, typeId, row, typeName, column)

    End Sub
    Private Sub ProcessCell(ByVal instanceId As Long, ByVal typeId As Long, ByVal row As Row, ByVal column As ColumnBase)

        If IsIfcColumn(column) Then
            If IsMainTableLabel(row, column) Then
                Exit Sub
            End If
            If IsRowInReferenceScope(row, column) Then Exit Sub
            If IsRelevantColumn(column) Then Exit Sub
        Else
            Exit Sub
        End If

        Dim typeName = String.Empty
        If row.Cells(column.Key).Status = CellStatus.Value Then
            Dim cell = row.Cells(column.Key)
            typeName = cell.TypeName
        End If

        WriteCellWithIdentity(instanceId, typeId, row, typeName, column)

    End Sub

    ''' <summary>
    ''' The type name reaches WriteCell as metadataPath, and the identity's Name is passed alongside
    ''' it.
    ''' </summary>
    Friend Sub WriteCellWithIdentity(ByVal instanceId As Long, ByVal typeId As Long, ByVal row As Row, ByVal metadataPath As String, ByVal column As ColumnBase)
        Dim explicitIfcElement As IdentityBase = Nothing
        ' A column with no IFC identity for the current _ifcVersion produces no output.
        If Identities.TryGetIfcIdentity(column, _ifcVersion, explicitIfcElement) Then
            WriteCell(instanceId, typeId, row, explicitIfcElement.Name, metadataPath, column)
        End If

    End Sub
#End Region

End Class
End Namespace
