' Adds string columns to a model's tables by following each row's referenced rows and copying a
' string found there. It also shortens prefixed string values in one table, and it lazily creates
' the module configuration. Each Layer method takes its identity from DC.Identities for the model.
' It then adds the target column, or reuses it if it already exists, and walks every row of each
' qualifying table, writing cells through Cells.Add. Classify attaches the shared _Classification
' to a column.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Progress

Partial Public NotInheritable Class FlatLayer
    Implements DataCube.Layers.ILayerModule, IWithProgressReporting, IWithModuleConfiguration

    ''' <summary>
    ''' Classification that Classify adds to a column's Classifications.
    ''' </summary>
    Private _Classification As SemanticClassification

    ''' <summary>
    ''' Qualifying tables are those carrying the inheritance-hierarchy classification or any of the
    ''' four listed identities. For each row, it follows the jump attribute to the referenced rows
    ''' and copies the first string found on a referenced row whose table has the entity identity.
    ''' Rows with no references, or with no matching referenced row, get no cell.
    ''' </summary>
    Private Sub LayerReferencedString(ByVal o As Model)

        ' Output buffer for TryGetReferencedRows, reassigned on every row that has references.
        Dim rwref As RowCollection = Nothing
        Dim s As String = String.Empty
        ' Metadata is set on the identity before any column is built from it, so a newly added
        ' column carries that metadata.
        Dim identity As SemanticIdentity = DC.Identities.GetIdentity("", o)
        identity.Metadata.SetItem("")

        For Each table In o.Tables
            If table.Classifications.Contains(IFC2x3.Classifications.GetInheritanceHierarchyKey("")) OrElse
                table.Identities.Contains("") OrElse
                table.Identities.Contains("") OrElse
                table.Identities.Contains("") OrElse
                table.Identities.Contains("") Then

                Dim column As ColumnBase
                ' Reusing an existing column keeps a repeated run from adding a second column for
                ' the same data.
                If Not table.Columns.Contains("") Then
                    'Create Entity Column
                    column = table.Columns.Add(identity, ColumnType.String)
                Else
                    column = table.Columns.Item("")
                End If

                For Each row In table.Rows
                    If row.Helper.TryGetReferencedRows(IFC2x3.Identities.GetJumpAttributeIdentityKey("", ""), rwref) Then
                        For Each rowref In rwref
                            If rowref.Table.Identities.Contains(IFC2x3.Identities.GetEntityIdentityKey("")) AndAlso
                                rowref.Helper.TryGetString("", s) Then
                                row.Cells.Add(column.Key, s)
                                ' Only the first match is used: if the second and third of three
                                ' referenced rows both qualify, the second one's string is
                                ' written.
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Like LayerReferencedString, but with three target columns. Every referenced row is examined,
    ''' with no early exit, so one row can receive values in all three columns.
    ''' </summary>
    Private Sub LayerReferencedStrings(ByVal o As Model)

        Dim rwref As RowCollection = Nothing
        Dim s As String = String.Empty

        ' Each identity gets its metadata before its column is created or looked up by key.
        Dim firstIdentity As SemanticIdentity = DC.Identities.GetIdentity("", o)
        firstIdentity.Metadata.SetItem("")

        Dim secondIdentity As SemanticIdentity = DC.Identities.GetIdentity("", o)
        secondIdentity.Metadata.SetItem("")

        Dim thirdIdentity As SemanticIdentity = DC.Identities.GetIdentity("", o)
        thirdIdentity.Metadata.SetItem("")

        For Each table In o.Tables
            If table.Classifications.Contains(IFC2x3.Classifications.GetInheritanceHierarchyKey("")) OrElse
                table.Identities.Contains("") OrElse
                table.Identities.Contains("") Then

                Dim firstColumn As ColumnBase
                Dim secondColumn As ColumnBase
                Dim thirdColumn As ColumnBase

                If Not table.Columns.Contains(firstIdentity.Key) Then
                    firstColumn = table.Columns.Add(firstIdentity, ColumnType.String)
                Else
                    firstColumn = table.Columns.Item(firstIdentity.Key)
                End If

                If Not table.Columns.Contains(secondIdentity.Key) Then
                    secondColumn = table.Columns.Add(secondIdentity, ColumnType.String)
                Else
                    secondColumn = table.Columns.Item(secondIdentity.Key)
                End If

                If Not table.Columns.Contains(thirdIdentity.Key) Then
                    thirdColumn = table.Columns.Add(thirdIdentity, ColumnType.String)
                Else
                    thirdColumn = table.Columns.Item(thirdIdentity.Key)
                End If

                For Each row In table.Rows
                    If row.Helper.TryGetReferencedRows(IFC2x3.Identities.GetJumpAttributeIdentityKey("", ""), rwref) Then
                        For Each rowref In rwref
                            ' Branches are tested in order (second column, then third, then
                            ' first), so a referenced table matching several identities feeds only
                            ' the earliest branch. The string read is nested inside the first two
                            ' branches, so a failed read there does not fall through to the later
                            ' ones.
                            If rowref.Table.Identities.Contains("") Then
                                If rowref.Helper.TryGetString("", s) Then
                                    row.Cells.Add(secondColumn.Key, s)
                                End If
                            ElseIf rowref.Table.Identities.Contains("") Then
                                If rowref.Helper.TryGetString("", s) Then
                                    row.Cells.Add(thirdColumn.Key, s)
                                End If
                            ElseIf rowref.Table.Identities.Contains("") AndAlso rowref.Helper.TryGetString("", s) Then
                                row.Cells.Add(firstColumn.Key, s)
                            End If
                        Next
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Works on one table looked up by name rather than on every table. It adds a string column and
    ''' fills it from the first qualifying referenced row of each row.
    ''' </summary>
    Private Sub LayerTableReference(ByVal o As Model)

        Dim rwref As RowCollection = Nothing
        Dim s As String = String.Empty
        Dim referenceTable As Table = Nothing
        Dim column As ColumnBase
        Dim identity As SemanticIdentity = DC.Identities.GetIdentity("", o)
        identity.Metadata.SetItem("")

        referenceTable = o.Tables.Item("")
        ' Returns without changes when the table is absent or lacks the required identity, so no
        ' column is added.
        If referenceTable Is Nothing OrElse Not referenceTable.Identities.Contains("") Then
            Return
        End If

        If Not referenceTable.Columns.Contains("") Then
            column = referenceTable.Columns.Add(identity, ColumnType.String)
        Else
            column = referenceTable.Columns.Item("")
        End If

        For Each row In referenceTable.Rows
            ' Same first-match rule as LayerReferencedString: the loop below exits after the first
            ' string written.
            If row.Helper.TryGetReferencedRows(IFC2x3.Identities.GetJumpAttributeIdentityKey("", ""), rwref) Then
                For Each rowref In rwref
                    If rowref.Table.Identities.Contains("") AndAlso rowref.Helper.TryGetString("", s) Then
                        row.Cells.Add(column.Key, s)
                        Exit For
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' For each row of one named table, a string value that starts with the prefix is shortened in
    ''' place. The first three characters are dropped, and the remainder is cut at the first
    ''' occurrence of the marker.
    ''' </summary>
    Private Sub LayerPrefixedValue(ByVal o As Model)

        Dim cell As Cell
        Dim column As ColumnBase
        Dim value As String
        Dim valueTable As Table

        valueTable = o.Tables.Item("")
        If valueTable IsNot Nothing Then
            For Each row In valueTable.Rows
                Try
                    ' The identity and column are resolved inside the loop, once per row. The
                    ' column key is the same for every row.
                    Dim identity As IdentityBase = DC.Identities.GetIdentity("", o)
                    column = valueTable.Columns.Item(identity.Key)
                    If column IsNot Nothing Then
                        cell = row.Cells.Item(column.Key)
                        If cell.HasValue Then
                            ' The cast assumes a string cell. Any other value type throws
                            ' InvalidCastException, which the Catch below handles by moving
                            ' on to the next row.
                            value = CType(cell.Value, StringValue).Value
                            If value.StartsWith("") Then
                                ' Example: for a 10-character value, part holds characters 4 to 10
                                ' (7 characters). If the marker is at index 2 of part, only its
                                ' first 2 characters are written back.
                                Dim part As String = value.Substring(3)
                                If part.Contains("") Then
                                    part = part.Substring(0, part.IndexOf(""))
                                    ' The shortened text goes to the same column it was read from.
                                    ' Values without the marker are left unchanged.
                                    row.Cells.Add(column.Key, part)
                                End If
                            End If
                        End If
                    End If
                    Continue For
                Catch ex As Exception
                    ' The per-row Try means any failure, such as a missing cell or a non-string
                    ' value, skips only that row, and the rest are still processed.
                    Continue For
                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' A Nothing column is ignored instead of raising an error.
    ''' </summary>
    Private Sub Classify(ByVal column As ColumnBase)
        If column IsNot Nothing Then
            column.Classifications.Add(_Classification)
        End If
    End Sub

#Region "Module Configuration"

    ''' <summary>
    ''' A reference to the module configuration.
    ''' </summary>
    Private _Configuration As ModuleConfiguration

    ''' <summary>
    ''' Gets the configuration of the module.
    ''' </summary>
    ''' <returns>The <see cref="ModuleConfiguration" /> of this module.</returns>
    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            ' Created on first access; later reads return the same instance.
            If _Configuration Is Nothing Then _Configuration = New ModuleConfiguration
            Return _Configuration
        End Get
    End Property

#End Region

End Class
