' Checks that a row reference points at an existing table and row and reports each failure.
' ValidateRowReference tests the table, then its deletion flag, then the row, then the row's
' deletion flag. It stops at the first failure, passes a description from FormatRowReference to
' HandleInvalidRowReference, and returns False. The remaining two methods only forward:
' ValidateAllRowReferences() to its overload with False, and AddRowToRowGroups to Groups.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Units

#End Region

Namespace DataModel
    Partial Public NotInheritable Class Model

        ''' <summary>
        ''' Validates a row reference: the table must exist and not be deleted, the row must exist and not be deleted.
        ''' </summary>
        ''' <returns>true if the referenced row is valid</returns>
        Private Function ValidateRowReference(table As Table, rowIndex As Integer, tableName As String, rowName As String) As Boolean
            Dim description As String

            ' The Nothing check must come before IsDeleted and the Rows lookup, which would
            ' otherwise dereference a missing table.
            If table Is Nothing Then
                description = FormatRowReference(tableName, rowName)
                HandleInvalidRowReference("" & description)
                Return False
            End If

            If table.IsDeleted Then
                description = FormatRowReference(tableName, rowName)
                HandleInvalidRowReference("" & description)
                Return False
            End If

            Dim inputRow = table.Rows(rowIndex)
            If inputRow Is Nothing Then
                description = FormatRowReference(tableName, rowName)
                ' Row-level failures also pass table.Name, which is available only because the
                ' table has been confirmed to exist.
                HandleInvalidRowReference(String.Format("", description, table.Name))
                Return False
            End If

            If inputRow.IsDeleted Then
                description = FormatRowReference(tableName, rowName)
                HandleInvalidRowReference(String.Format("", description, table.Name))
                Return False
            End If

            ' Hidden rows still pass, since only existence and the deletion flags are tested.
            Return True
        End Function

        Private Function FormatRowReference(tableName As String, rowName As String) As String
            Dim result As String
            ' A null or empty tableName selects this branch whatever rowName holds. The
            ' loaded-model reference update passes Nothing for both names.
            If String.IsNullOrEmpty(tableName) Then
                result = ""
            Else
                result = String.Format("", tableName, rowName)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Updates all row references in the model.
        ''' </summary>
        Public Sub ValidateAllRowReferences()
            ValidateAllRowReferences(False)
        End Sub

        Friend Sub AddRowToRowGroups(currentRow As Row)
            Groups.AddRowToRowGroups(currentRow)
        End Sub

End Class

End Namespace
