' Holds the column, row and table keys of one cell, together with per-cell id bookkeeping: a set
' of registered ids and a current id. Callers read the keys through the getters, add ids with
' RegisterId and read them back through GetSeenIds.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace CellIndexing
Friend Class CellKeyIndex

    Private column As ColumnKey
    Private row As RowKey
    Private table As TableKey
    ''' <summary>
    ''' Used as a set of ids, and entries added here always get the value False.
    ''' </summary>
    Private ClassLineNumbers As Dictionary(Of Int64, Boolean)
    ''' <summary>
    ''' Stays 0 until SetCurrentId is called.
    ''' </summary>
    Private ClassPrimaryKey As Int64

    Friend Sub New(columnKey As ColumnKey, rowKey As RowKey, tableKey As TableKey)
        column = columnKey
        row = rowKey
        table = tableKey
        ClassLineNumbers = New Dictionary(Of Int64, Boolean)
    End Sub

    Friend Function GetColumnKey() As ColumnKey
        Return column
    End Function

    Friend Function GetRowKey() As RowKey
        Return row
    End Function

    Friend Function GetTableKey() As TableKey
        Return table
    End Function

    ''' <summary>
    ''' Returns the live dictionary, so any changes a caller makes alter this index.
    ''' </summary>
    Friend Function GetSeenIds() As Dictionary(Of Int64, Boolean)
        Return ClassLineNumbers
    End Function

    Friend Function GetCurrentId() As Int64
        Return ClassPrimaryKey
    End Function

    Friend Sub SetCurrentId(id As Int64)
        ClassPrimaryKey = id
    End Sub

    Friend Sub RegisterId(lineNumber As Int64)
        ' Duplicate ids are ignored, so registering the same id twice leaves a single entry.
        If ClassLineNumbers.ContainsKey(lineNumber) = False Then
            ClassLineNumbers.Add(lineNumber, False)
        End If
    End Sub

End Class
End Namespace
