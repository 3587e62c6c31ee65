' Represents a query condition that compares string column values against a set of strings, using
' a StringOperator and a case-sensitivity flag. The constructors copy the supplied strings into a
' private HashSet, so duplicates collapse and later changes to the caller's sequence do not affect
' the item. The same three fields feed serialization, equality and cloning, and nothing reassigns
' them after construction.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
    Public NotInheritable Class StringValueQueryItem
        Inherits ValueQueryItem

        Private m_Operator As DataCube.Query.StringOperator
        ''' <summary>
        ''' Uses the default string comparer, so entries match exactly and "A" and "a" stay distinct
        ''' whatever m_CaseSensitive says.
        ''' </summary>
        Private m_Values As HashSet(Of String)
        Private m_CaseSensitive As Boolean

        ''' <summary>
        ''' Calls the parameterless base constructor, so this overload passes no column identities,
        ''' unlike the others.
        ''' </summary>
        Public Sub New(ByVal [operator] As DataCube.Query.StringOperator, ByVal caseSensitive As Boolean, ByVal value As IEnumerable(Of String))
            MyBase.New()
            Me.m_Operator = [operator]
            Me.m_CaseSensitive = caseSensitive
            Me.m_Values = New HashSet(Of String)(value)
        End Sub

        Public Sub New(ByVal columnIdentities As IEnumerable(Of IdentityBase), ByVal [operator] As DataCube.Query.StringOperator, ByVal caseSensitive As Boolean, ByVal value As String)
            MyBase.New(columnIdentities)
            Me.m_Operator = [operator]
            Me.m_CaseSensitive = caseSensitive
            Me.m_Values = New HashSet(Of String)()
            ' Wraps the single value in a one-element set so the rest of the class treats every
            ' item as multi-valued.
            Me.m_Values.Add(value)
        End Sub

        Public Sub New(ByVal columnIdentity As IdentityBase, ByVal [operator] As DataCube.Query.StringOperator, ByVal caseSensitive As Boolean, ByVal value As IEnumerable(Of String))
            MyBase.New(columnIdentity)
            Me.m_Operator = [operator]
            Me.m_CaseSensitive = caseSensitive
            Me.m_Values = New HashSet(Of String)(value)
        End Sub

        Public Sub New(ByVal columnIdentities As IEnumerable(Of IdentityBase), ByVal [operator] As DataCube.Query.StringOperator, ByVal caseSensitive As Boolean, ByVal value As IEnumerable(Of String))
            MyBase.New(columnIdentities)
            Me.m_Operator = [operator]
            Me.m_CaseSensitive = caseSensitive
            Me.m_Values = New HashSet(Of String)(value)
        End Sub

        ''' <summary>
        ''' Writes, in this order: column identities, the operator as one byte, the value count,
        ''' each string, then the case flag; a reader must follow the same order. Strings come out
        ''' in the set's enumeration order, not sorted.
        ''' </summary>
        Friend Overrides Sub AppendToStreamAsSubSection(ByVal section As StreamSectionWriter)
            Dim subSection As New StreamSectionWriter(41, section)
            If True Then
                Me.AppendColumnIdentitiesToStream(subSection)
                subSection.WriteByte(CByte(Me.m_Operator))
            End If
            subSection.WriteInt32(Me.m_Values.Count)

            If True Then
                Dim value As String
                For Each value In Me.m_Values
                    subSection.WriteString(value)
                Next value
            End If

            subSection.WriteBoolean(Me.m_CaseSensitive)

            subSection.Close()
        End Sub

        ''' <summary>
        ''' Gets the string operator for the comparison.
        ''' </summary>
        Public ReadOnly Property [Operator]() As DataCube.Query.StringOperator
            Get
                Return Me.m_Operator
            End Get
        End Property

        Public ReadOnly Property HasNotOperator() As Boolean
            Get
                Select Case Me.Operator
                    ' These six negated operators count as not-operators; every other
                    ' StringOperator value falls to Case Else.
                    Case Query.StringOperator.NotContains, Query.StringOperator.NotEndsWith, Query.StringOperator.NotEqual, Query.StringOperator.NotStartsWith, Query.StringOperator.NotLike, Query.StringOperator.NotMatch
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the string comparing uses case sensitivity.
        ''' </summary>
        Public ReadOnly Property CaseSensitive As Boolean
            Get
                Return Me.m_CaseSensitive
            End Get
        End Property

        Public ReadOnly Property Values() As ReadOnlyCollection(Of String)
            Get
                ' Builds a fresh read-only list on each call, so callers get a snapshot and cannot
                ' reach the underlying set.
                Return Me.m_Values.ToList().AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property HasEmptyValue() As Boolean
            Get
                Return Me.m_Values.Contains(String.Empty)
            End Get
        End Property

        Public ReadOnly Property HasOnlyEmptyValue() As Boolean
            Get
                ' Uses IsNullOrEmpty, so a set holding only Nothing also counts here, while
                ' HasEmptyValue checks for String.Empty alone.
                Return Me.m_Values.Count = 1 AndAlso String.IsNullOrEmpty(Me.m_Values.First)
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType() As DataModel.Columns.ColumnType
            Get
                Return DataModel.Columns.ColumnType.String
            End Get
        End Property

        ''' <summary>
        ''' Compares the case flag, the operator and the values only; column identities are not
        ''' examined here.
        ''' </summary>
        Friend Overrides Function EqualsInternal(ByVal other As QueryItemBase) As Boolean
            If TypeOf other Is StringValueQueryItem Then
                Dim otherItem As StringValueQueryItem = DirectCast(other, StringValueQueryItem)
                If Me.m_CaseSensitive <> otherItem.m_CaseSensitive Then
                    Return False
                End If

                If Me.m_Operator <> otherItem.m_Operator Then
                    Return False
                End If

                If True Then
                    Dim val As String
                    ' Each of this item's values must appear in the other set, and with the count
                    ' check below this gives set equality regardless of order. Example: {a,b}
                    ' against {a,b,c} passes this loop but fails on count, 2 against 3.
                    For Each val In Me.m_Values
                        If otherItem.m_Values.Contains(val) = False Then
                            Return False
                        End If
                    Next val
                End If

                If Me.m_Values.Count <> otherItem.m_Values.Count Then
                    Return False
                End If

                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Function Clone() As QueryItemBase
            ' Passing the set to the constructor builds a new HashSet, so the clone does not share
            ' its value collection with this item.
            Return New StringValueQueryItem(Me.ColumnIdentities, Me.m_Operator, Me.m_CaseSensitive, Me.m_Values)
        End Function
    End Class
End Namespace
