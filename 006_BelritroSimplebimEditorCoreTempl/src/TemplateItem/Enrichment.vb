' Holds one enrichment rule: a target table name plus columns that each resolve to a match or set
' role. MatchColumn and SetColumns rescan Columns on every read and skip invalid columns, so later
' additions show up. IsValid counts valid match and set columns and rejects set columns without
' exactly one match column.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace TemplateItem
Public Class Enrichment
    Inherits ModelDataItemBase

    Property TableKeyOrName As String

    ''' <summary>
    ''' The constructor creates this empty; callers fill it afterwards, and the derived properties
    ''' read it on each access.
    ''' </summary>
    ReadOnly Property Columns As List(Of EnrichmentColumn)

    ReadOnly Property MatchColumn As EnrichmentColumn
        Get
            ' Returns the first valid match column, so any further valid match columns are never
            ' returned here.
            For Each col As EnrichmentColumn In Columns
                If col.ColumnTypeResolved = EnrichmentColumnType.Match AndAlso col.IsValid Then
                    Return col
                End If
            Next
            Return Nothing
        End Get
    End Property

    ReadOnly Property SetColumns As List(Of EnrichmentColumn)
        Get
            Dim setCols As New List(Of EnrichmentColumn)

            For Each col As EnrichmentColumn In Columns
                If col.ColumnTypeResolved = EnrichmentColumnType.Set AndAlso col.IsValid Then
                    setCols.Add(col)
                End If
            Next

            Return setCols
        End Get
    End Property

    ''' <summary>
    ''' Does SetColumns contain the MatchColumn?
    ''' In COBie this would mean that there will be two columns with the same header in the data model
    ''' </summary>
    ReadOnly Property SetColumnsContainMatchColumn As Boolean
        Get
            Dim match As EnrichmentColumn = MatchColumn
            If match Is Nothing Then Return False

            Dim matchName As String = match.ColumnKeyOrName
            For Each col As EnrichmentColumn In SetColumns
                ' Names are compared ignoring case, so "Name" and "NAME" count as the same column.
                If col.ColumnKeyOrName.Equals(matchName, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' TableName must be supplied
            If String.IsNullOrEmpty(TableKeyOrName) Then Return False

            Dim nrColumnMatch As Integer = 0
            Dim nrColumnSet As Integer = 0

            For Each col As EnrichmentColumn In Columns
                ' Guard
                If Not col.IsValid Then Continue For

                Select Case col.ColumnTypeResolved

                    Case EnrichmentColumnType.Match
                        nrColumnMatch += 1

                    Case EnrichmentColumnType.Set
                        nrColumnSet += 1

                End Select
            Next

            ' Example: two valid match columns with one set column fail, while zero set columns
            ' pass whatever the match count, so an empty Columns list is valid.
            If (nrColumnMatch <> 1) And (nrColumnSet > 0) Then Return False

            Return True
        End Get
    End Property


    Public Sub New(tableKeyOrName As String)
        Me.TableKeyOrName = tableKeyOrName
        _Columns = New List(Of EnrichmentColumn)
    End Sub
End Class
End Namespace
