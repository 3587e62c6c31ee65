' Provides the shared base for template items: a one-way handled flag, an optional source address
' and report action, and shared parsers that turn free-text template cells into nullable booleans,
' logical values and query operators. Option Compare Text makes each string Case in these parsers
' ignore letter case, so "yes", "Yes" and "YES" all match. Derived items supply IsValid, and code
' in the same assembly calls MarkAsHandled once an item has been processed, after which
' IsAlreadyHandled stays true.
Option Compare Text

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace TemplateItem
    Public MustInherit Class TemplateItemBase
        Public MustOverride ReadOnly Property IsValid As Boolean

        ''' <summary>
        ''' Protected, so only derived template items can be constructed.
        ''' </summary>
        Protected Sub New()
        End Sub

        Public ReadOnly Property IsAlreadyHandled As Boolean
            Get
                Return _IsAlreadyHandled
            End Get
        End Property

        ''' <summary>
        ''' Friend and one-way: nothing resets the flag, so once set the item reports handled from
        ''' then on.
        ''' </summary>
        Friend Sub MarkAsHandled()
            _IsAlreadyHandled = True
        End Sub

        Public Property SourceAddress As String

        Public ReadOnly Property HasSourceAddress As Boolean
            Get
                ' Whitespace-only text counts as no address, e.g. "  " gives False.
                Return Not String.IsNullOrWhiteSpace(SourceAddress)
            End Get
        End Property

        Public Property ReportAction As ReportActionType

        ''' <summary>
        ''' Only null or empty input gives Nothing; any other text that is not YES or TRUE after
        ''' trimming gives False, so "No", "1" and even "   " resolve to False rather than unknown.
        ''' </summary>
        Public Shared Function ResolveBoolean(value As String) As Boolean?
            If String.IsNullOrEmpty(value) Then
                Return Nothing
            Else
                Select Case value.Trim()
                    Case "YES", "TRUE"
                        Return True
                    Case Else
                        Return False
                End Select
            End If
        End Function

        ''' <summary>
        ''' Uses the same null rule as ResolveBoolean but adds a third outcome: " unknown " trims to
        ''' UNKNOWN and gives Undefined, while unrecognised text falls to FalseType.
        ''' </summary>
        Public Shared Function ResolveLogical(value As String) As LogicalType?
            If String.IsNullOrEmpty(value) Then
                Return Nothing
            Else
                Select Case value.Trim()
                    Case "YES", "TRUE"
                        Return LogicalType.TrueType
                    Case "UNDEFINED", "UNKNOWN"
                        Return LogicalType.Undefined
                    Case Else
                        Return LogicalType.FalseType
                End Select
            End If
        End Function

        Public Shared Function ResolveStringOperator(value As String) As Query.StringOperator
            If String.IsNullOrEmpty(value) Then
                Return Query.StringOperator.Undefined
            Else
                ' Spaces are removed and the text upper-cased so verbose labels collapse to keys,
                ' e.g. "Must match one of the values (regular expression)" becomes
                ' MUSTMATCHONEOFTHEVALUES(REGULAREXPRESSION) and gives Match; only spaces are
                ' stripped, so a tab in the text leads to Undefined.
                Select Case value.Replace(" ", String.Empty).ToUpper()
                    Case "=", "EQUALS", "EQUAL", "MUSTBEONEOFTHEVALUES"
                        Return Query.StringOperator.Equals
                    Case "<>", "NOTEQUALS", "NOTEQUAL", "MUSTNOTBEANYOFTHEVALUES"
                        Return Query.StringOperator.NotEqual
                    Case "CONTAINS", "CONTAIN", "MUSTCONTAINONEOFTHEVALUES"
                        Return Query.StringOperator.Contains
                    Case "NOTCONTAINS", "NOTCONTAIN", "MUSTNOTCONTAINANYOFTHEVALUES"
                        Return Query.StringOperator.NotContains
                    Case "STARTSWITH", "MUSTSTARTWITHONEOFTHEVALUES"
                        Return Query.StringOperator.StartsWith
                    Case "NOTSTARTSWITH", "MUSTNOTSTARTWITHANYOFTHEVALUES"
                        Return Query.StringOperator.NotStartsWith
                    Case "ENDSWITH", "MUSTENDWITHONEOFTHEVALUES"
                        Return Query.StringOperator.EndsWith
                    Case "NOTENDSWITH", "MUSTNOTENDWITHANYOFTHEVALUES"
                        Return Query.StringOperator.NotEndsWith
                    Case "LIKE", "MUSTBELIKEONEOFTHEVALUES(WITHWILDCARDS)"
                        Return Query.StringOperator.Like
                    Case "NOTLIKE", "MUSTNOTBELIKEANYOFTHEVALUES(WITHWILDCARDS)"
                        Return Query.StringOperator.NotLike
                    Case "MATCH", "MUSTMATCHONEOFTHEVALUES(REGULAREXPRESSION)"
                        Return Query.StringOperator.Match
                    Case "NOTMATCH", "NOMATCH", "MUSTNOTMATCHANYOFTHEVALUES(REGULAREXPRESSION)"
                        Return Query.StringOperator.NotMatch
                    Case Else
                        Return Query.StringOperator.Undefined
                End Select
            End If
        End Function

        Public Shared Function ResolveNumericOperator(value As String) As Query.NumericOperator
            If String.IsNullOrEmpty(value) Then
                Return Query.NumericOperator.Undefined
            Else
                ' No upper-casing here, yet the match still ignores case through Option Compare
                ' Text, so "Greater than or equal to" becomes GreaterThanOrEqualTo and gives
                ' GreaterThanEqualsTo.
                Select Case value.Replace(" ", String.Empty)
                    Case "=", "EQUALS", "EQUAL"
                        Return Query.NumericOperator.Equals
                    Case "<>", "NOTEQUALS", "NOTEQUAL"
                        Return Query.NumericOperator.NotEquals
                    Case "GREATERTHAN"
                        Return Query.NumericOperator.GreaterThan
                    Case "GREATERTHANOREQUALTO"
                        Return Query.NumericOperator.GreaterThanEqualsTo
                    Case "LESSTHAN"
                        Return Query.NumericOperator.LessThan
                    Case "LESSTHANOREQUALTO"
                        Return Query.NumericOperator.LessThanEqualsTo
                    ' Symbols other than = and <>, such as ">", are not recognised and give
                    ' Undefined.
                    Case Else
                        Return Query.NumericOperator.Undefined
                End Select
            End If
        End Function

        Private _IsAlreadyHandled As Boolean
    End Class
End Namespace
