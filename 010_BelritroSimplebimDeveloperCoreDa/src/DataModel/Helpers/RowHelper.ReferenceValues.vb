Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Helpers

  Partial Public NotInheritable Class RowHelper

#Region "Private members"


#End Region

#Region "Getters of TIME_OF_DAY"

    ''' <summary>
    ''' Returns Nothing when the column has no cell value. The typed overload is only reached with a
    ''' non-null cell.
    ''' </summary>
    Public Function GetTimeOfDayValue(ByVal column As ColumnBase) As TimeOfDayValue

      Dim cellValue As CellValueBase = GetCellValue(column)

      If cellValue IsNot Nothing Then
        Return MyGetTimeOfDayValue(cellValue)
      Else
        Return Nothing
      End If

    End Function

    ''' <summary>
    ''' Same contract as the column overload, with the cell looked up by column key.
    ''' </summary>
    Public Function GetTimeOfDayValue(ByVal columnKey As ColumnKey) As TimeOfDayValue

      Dim cellValue As CellValueBase = GetCellValue(columnKey)

      If cellValue IsNot Nothing Then
        Return MyGetTimeOfDayValue(cellValue)
      Else
        Return Nothing
      End If

    End Function

    ''' <summary>
    ''' Same contract as the column overload, with the cell looked up by column identity.
    ''' </summary>
    Public Function GetTimeOfDayValue(ByVal columnIdentity As IdentityBase) As TimeOfDayValue

      Dim cellValue As CellValueBase = GetCellValue(columnIdentity)

      If cellValue IsNot Nothing Then
        Return MyGetTimeOfDayValue(cellValue)
      Else
        Return Nothing
      End If

    End Function

    ''' <summary>
    ''' Same contract as the column overload, with the cell looked up by identity key.
    ''' </summary>
    Public Function GetTimeOfDayValue(ByVal columnIdentityKey As IdentityKey) As TimeOfDayValue

      Dim cellValue As CellValueBase = GetCellValue(columnIdentityKey)

      If cellValue IsNot Nothing Then
        Return MyGetTimeOfDayValue(cellValue)
      Else
        Return Nothing
      End If

    End Function

    ''' <summary>
    ''' Same contract as the column overload, with the cell looked up by identity source key string.
    ''' </summary>
    Public Function GetTimeOfDayValue(ByVal columnIdentitySourceKey As String) As TimeOfDayValue

      Dim cellValue As CellValueBase = GetCellValue(columnIdentitySourceKey)

      If cellValue IsNot Nothing Then
        Return MyGetTimeOfDayValue(cellValue)
      Else
        Return Nothing
      End If

    End Function

#End Region

#Region "Getters of REFERENCE"

    ''' <summary>
    ''' A cell of any other value type returns False instead of throwing. In that case value is not
    ''' assigned, so the caller's variable keeps its old content.
    ''' </summary>
    Private Function TryGetReferenceValue(ByVal cellValue As CellValueBase, ByRef value As ReferenceValue) As Boolean
      If cellValue IsNot Nothing AndAlso TypeOf cellValue Is ReferenceValue Then
        value = CType(cellValue, ReferenceValue)
        Return True
      Else
        Return False
      End If
    End Function

    Public Function TryGetReferenceValue(ByVal column As ColumnBase, ByRef value As ReferenceValue) As Boolean
      Dim cellValue As CellValueBase = Nothing
      ' AndAlso short-circuits, so the type check runs only when the cell lookup succeeded. False
      ' covers both a missing cell and a cell that is not a reference.
      Return TryGetCellValue(column, cellValue) AndAlso TryGetReferenceValue(cellValue, value)
    End Function

    Public Function TryGetReferenceValue(ByVal columnKey As ColumnKey, ByRef value As ReferenceValue) As Boolean
      Dim cellValue As CellValueBase = Nothing
      Return TryGetCellValue(columnKey, cellValue) AndAlso TryGetReferenceValue(cellValue, value)
    End Function

    Public Function TryGetReferenceValue(ByVal columnIdentity As IdentityBase, ByRef value As ReferenceValue) As Boolean
      Dim cellValue As CellValueBase = Nothing
      Return TryGetCellValue(columnIdentity, cellValue) AndAlso TryGetReferenceValue(cellValue, value)
    End Function

    Public Function TryGetReferenceValue(ByVal columnIdentityKey As IdentityKey, ByRef value As ReferenceValue) As Boolean
      Dim cellValue As CellValueBase = Nothing
      Return TryGetCellValue(columnIdentityKey, cellValue) AndAlso TryGetReferenceValue(cellValue, value)
    End Function

    Public Function TryGetReferenceValue(ByVal columnIdentitySourceKey As String, ByRef value As ReferenceValue) As Boolean
      Dim cellValue As CellValueBase = Nothing
      Return TryGetCellValue(columnIdentitySourceKey, cellValue) AndAlso TryGetReferenceValue(cellValue, value)
    End Function

#End Region

#Region "TryGetReferencedRow"

    ''' <summary>
    ''' Returns the Row corresponds to the ReferenceValue of the specified Column.
    ''' </summary>
    ''' <param name="column">The Column to be get its Row.</param>
    ''' <param name="row">The result Row (if exists).</param>
    ''' <returns>True if the operation was successful.</returns>
    Public Function TryGetReferencedRow(ByVal column As ColumnBase, ByRef row As Row) As Boolean

      ' False has two causes that the caller cannot tell apart: the column holds no reference
      ' value, or the referenced row is not found. In both cases row is left unchanged.
      Dim referenceValue As ReferenceValue = Nothing

      If TryGetReferenceValue(column, referenceValue) Then
        Dim rowCandidate As Row = Nothing
        ' The lookup goes through the model that owns this row's table, so a reference can resolve
        ' to a row in any table of that model. The caller's row is assigned only when this
        ' succeeds.
        If Me._parentRow.Table.Model.Helper.TryGetTableRow(referenceValue, rowCandidate) Then
          row = rowCandidate
          Return True
        Else
          ' A reference that the model cannot resolve returns False here. The caller's row
          ' argument keeps whatever it held before.
          Return False
        End If
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' Returns the Row corresponds to the ReferenceValue of the specified Column.
    ''' </summary>
    ''' <param name="columnKey">The Column to be get its Row.</param>
    ''' <param name="row">The result Row (if exists).</param>
    ''' <returns>True if the operation was successful.</returns>
    Public Function TryGetReferencedRow(ByVal columnKey As ColumnKey, ByRef row As Row) As Boolean

      Dim referenceValue As ReferenceValue = Nothing

      If TryGetReferenceValue(columnKey, referenceValue) Then
        Dim rowCandidate As Row = Nothing
        If Me._parentRow.Table.Model.Helper.TryGetTableRow(referenceValue, rowCandidate) Then
          row = rowCandidate
          Return True
        Else
          Return False
        End If
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' Returns the Row corresponds to the ReferenceValue of the specified Column.
    ''' </summary>
    ''' <param name="columnIdentity">The Identity of the Column to be get its Row.</param>
    ''' <param name="row">The result Row (if exists).</param>
    ''' <returns>True if the operation was successful.</returns>
    Public Function TryGetReferencedRow(ByVal columnIdentity As IdentityBase, ByRef row As Row) As Boolean

      Dim referenceValue As ReferenceValue = Nothing

      If TryGetReferenceValue(columnIdentity, referenceValue) Then
        Dim rowCandidate As Row = Nothing
        If Me._parentRow.Table.Model.Helper.TryGetTableRow(referenceValue, rowCandidate) Then
          row = rowCandidate
          Return True
        Else
          Return False
        End If
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' Returns the Row corresponds to the ReferenceValue of the specified Column.
    ''' </summary>
    ''' <param name="columnIdentityKey">The IdentityKey of the Column to be get its Row.</param>
    ''' <param name="row">The result Row (if exists).</param>
    ''' <returns>True if the operation was successful.</returns>
    Public Function TryGetReferencedRow(ByVal columnIdentityKey As IdentityKey, ByRef row As Row) As Boolean

      Dim referenceValue As ReferenceValue = Nothing

      If TryGetReferenceValue(columnIdentityKey, referenceValue) Then
        Dim rowCandidate As Row = Nothing
        If Me._parentRow.Table.Model.Helper.TryGetTableRow(referenceValue, rowCandidate) Then
          row = rowCandidate
          Return True
        Else
          Return False
        End If
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' Returns the Row corresponds to the ReferenceValue of the specified Column.
    ''' </summary>
    ''' <param name="columnIdentitySourceKey">The IdentitySourceKey string of the Column to be get its Row.</param>
    ''' <param name="row">The result Row (if exists).</param>
    ''' <returns>True if the operation was successful.</returns>
    ''' <remarks>The IdentitySourceKey strings of the Columns are presented in the Identity node of the XML descriptors.</remarks>
    Public Function TryGetReferencedRow(ByVal columnIdentitySourceKey As String, ByRef row As Row) As Boolean

      Dim referenceValue As ReferenceValue = Nothing

      If TryGetReferenceValue(columnIdentitySourceKey, referenceValue) Then
        Dim rowCandidate As Row = Nothing
        If Me._parentRow.Table.Model.Helper.TryGetTableRow(referenceValue, rowCandidate) Then
          row = rowCandidate
          Return True
        Else
          Return False
        End If
      Else
        Return False
      End If

    End Function

#End Region

#Region "Getters of REFERENCE"

    ''' <summary>
    ''' A non-reference cell gives Nothing rather than an exception. Callers therefore get the same
    ''' Nothing for a missing cell and for a cell of another type.
    ''' </summary>
    Private Function GetReferenceValue(ByVal cellValue As CellValueBase) As ReferenceValue
      If cellValue IsNot Nothing AndAlso TypeOf cellValue Is ReferenceValue Then
        Return CType(cellValue, ReferenceValue)
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the column has no cell value or when the cell is not a reference.
    ''' </summary>
    Public Function GetReferenceValue(ByVal column As ColumnBase) As ReferenceValue

      Dim cellValue As CellValueBase = GetCellValue(column)

      If cellValue IsNot Nothing Then
        Return GetReferenceValue(cellValue)
      Else
        Return Nothing
      End If

    End Function

    Public Function GetReferenceValue(ByVal columnKey As ColumnKey) As ReferenceValue

      Dim cellValue As CellValueBase = GetCellValue(columnKey)

      If cellValue IsNot Nothing Then
        Return GetReferenceValue(cellValue)
      Else
        Return Nothing
      End If

    End Function

    Public Function GetReferenceValue(ByVal columnIdentity As IdentityBase) As ReferenceValue

      Dim cellValue As CellValueBase = GetCellValue(columnIdentity)

      If cellValue IsNot Nothing Then
        Return GetReferenceValue(cellValue)
      Else
        Return Nothing
      End If

    End Function

#End Region

  End Class

End Namespace
