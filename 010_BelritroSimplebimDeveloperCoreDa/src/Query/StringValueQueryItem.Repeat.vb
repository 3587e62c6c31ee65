' Holds a string filter for a value query: an operator, a case-sensitivity flag and a list of
' strings, optionally tied to column identities held by the base class. Each constructor builds
' its own private list from the given strings, and Values only ever hands out a read-only view of
' that list. AppendToStreamAsSubSection writes all of this state into a nested stream section in a
' fixed field order.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Query
Public NotInheritable Class StringValueQueryItem : Inherits Query.ValueQueryItem

#Region "Properties"
    Private _operator As StringOperator
    Private _values As List(Of String)
    Private _caseSensitive As Boolean

    ''' <summary>
    ''' Gets the string operator for the string value filter.
    ''' </summary>
    Public ReadOnly Property [Operator] As StringOperator
        Get
            Return _operator
        End Get
    End Property

    ''' <summary>
    ''' Returns a value indicating whether the operator has a negation.
    ''' </summary>
    Public ReadOnly Property HasNotOperator As Boolean
        Get
            ' The six operators listed are the non-negated ones; any other StringOperator value,
            ' including one not named here, is reported as negated.
            Select Case Me.Operator
                Case StringOperator.Equal, StringOperator.StartsWith, StringOperator.EndsWith, StringOperator.Like, StringOperator.Contains, StringOperator.Match
                    Return False
                Case Else
                    Return True
            End Select
        End Get
    End Property

    Public ReadOnly Property CaseSensitive As Boolean
        Get
            Return _caseSensitive
        End Get
    End Property

    Public ReadOnly Property Values As ReadOnlyCollection(Of String)
        Get
            ' AsReadOnly wraps the live list rather than copying it, but no shown member changes
            ' the list after construction.
            Return _values.AsReadOnly
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType As ColumnType
        Get
            Return ColumnType.String
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean, ByVal value As IEnumerable(Of String))
        _operator = [operator]
        _caseSensitive = caseSensitive
        ' This constructor passes no column identities, so the base is built by its parameterless
        ' constructor. A Nothing sequence makes the List constructor throw.
        _values = New List(Of String)(value)
    End Sub

    Public Sub New(ByVal columnIdentities As IEnumerable(Of Identification.IdentityBase), ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean, ByVal value As String)
        MyBase.New(columnIdentities)
        _operator = [operator]
        _caseSensitive = caseSensitive
        ' A single value becomes a one-element list; a Nothing value is stored as an entry rather
        ' than rejected.
        _values = New List(Of String)
        _values.Add(value)
    End Sub

    Public Sub New(ByVal columnIdentity As Identification.IdentityBase, ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean, ByVal value As IEnumerable(Of String))
        MyBase.New(columnIdentity)
        _operator = [operator]
        _caseSensitive = caseSensitive
        _values = New List(Of String)(value)
    End Sub

    Public Sub New(ByVal columnIdentities As IEnumerable(Of Identification.IdentityBase), ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean, ByVal value As IEnumerable(Of String))
        MyBase.New(columnIdentities)
        _operator = [operator]
        _caseSensitive = caseSensitive
        _values = New List(Of String)(value)
    End Sub
#End Region

    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
        Dim strValueSection As StreamSectionWriter

        ' Fields are written as column identities, operator byte, string count, each string, then
        ' the case flag; a reader must consume them in this same order.
        strValueSection = New StreamSectionWriter(41, section)

        Me.AppendColumnIdentitiesToStream(strValueSection)
        ' CByte throws an OverflowException if the operator's underlying value lies outside 0 to
        ' 255.
        strValueSection.WriteByte(CByte(_operator))
        ' The count is written before the strings so a reader knows how many to read; for example,
        ' values {"a", "b"} write 2, then "a", then "b".
        strValueSection.WriteInt32(_values.Count)
        For Each strValue In _values
            strValueSection.WriteString(strValue)
        Next
        strValueSection.WriteBoolean(_caseSensitive)
        strValueSection.Close()
    End Sub

End Class

End Namespace
