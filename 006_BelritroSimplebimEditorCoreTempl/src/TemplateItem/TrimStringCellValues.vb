' Describes one template instruction to strip text from the string cells of a named table column,
' keeping the raw template text and resolving it on demand. TrimTypeResolved is the hub: IsValid
' rejects an unknown trim type, and the two Friend properties translate it into a query string
' operator and a replace-command operator for code in the same assembly. Case sensitivity defaults
' to true when the template leaves it blank.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace TemplateItem
    <DebuggerDisplay("{ToString}")>
    Public Class TrimStringCellValues
        Inherits ModelDataItemBase
        ''' <summary>
        ''' BeforeOrAfterCopy is fixed here; the other values stay settable after construction.
        ''' </summary>
        Public Sub New(tableKeyOrName As String, columnKeyOrName As String, trimType As String, trimValues As List(Of String), caseSensitive As String, beforeOrAfterCopy As BeforeOrAfter)
            Me.TableKeyOrName = tableKeyOrName
            Me.ColumnKeyOrName = columnKeyOrName
            Me.TrimType = trimType
            Me.TrimValues = trimValues
            Me.CaseSensitive = caseSensitive
            Me._BeforeOrAfterCopy = beforeOrAfterCopy
        End Sub

        Public ReadOnly Property BeforeOrAfterCopy As BeforeOrAfter


        Public Property TableKeyOrName As String

        Public Property ColumnKeyOrName As String

        Public Property TrimType As String
        Public ReadOnly Property TrimTypeResolved As StringTrimType
            Get
                If Not String.IsNullOrEmpty(TrimType) Then
                    ' Trimmed only at the ends, so "regex inverse" matches but "Regex  Inverse"
                    ' with two inner spaces gives Unknown.
                    Select Case TrimType.ToUpper().Trim()
                        Case "PREFIX"
                            Return StringTrimType.Prefix
                        Case "POSTFIX"
                            Return StringTrimType.Postfix
                        Case "ANYWHERE"
                            Return StringTrimType.Anywhere
                        Case "REGEX"
                            Return StringTrimType.RegularExpression
                        Case "REGEX INVERSE"
                            Return StringTrimType.RegularExpressionInverse
                        Case Else
                            Return StringTrimType.Unknown
                    End Select
                Else
                    Return StringTrimType.Unknown
                End If
            End Get
        End Property

        Public Property TrimValues As List(Of String)

        Public Property CaseSensitive As String
        Public ReadOnly Property CaseSensitiveResolved As Boolean
            Get
                'Case sensitive is default true.
                Dim resolved = ResolveBoolean(CaseSensitive)
                ' Only null or empty text keeps the default; "No" or "false" resolves to False
                ' through ResolveBoolean, and "Yes" to True.
                If resolved.HasValue Then
                    Return resolved.Value
                End If
                Return True
            End Get
        End Property

        Friend ReadOnly Property StringOperatorResolved As StringOperator
            Get
                ' Only Prefix and Postfix narrow the match; Anywhere, both regex types and Unknown
                ' all give Contains.
                Select Case TrimTypeResolved
                    Case StringTrimType.Prefix
                        Return StringOperator.StartsWith
                    Case StringTrimType.Postfix
                        Return StringOperator.EndsWith
                    Case Else
                        Return StringOperator.Contains
                End Select
            End Get
        End Property

        Friend ReadOnly Property ReplaceOperatorResolved As Commands.ReplaceCellValueStringOperator
            Get
                ' Unlike StringOperatorResolved, the regex types keep their own operators here;
                ' only Anywhere and Unknown fall to Contains.
                Select Case TrimTypeResolved
                    Case StringTrimType.Prefix
                        Return Commands.ReplaceCellValueStringOperator.StartsWith
                    Case StringTrimType.Postfix
                        Return Commands.ReplaceCellValueStringOperator.EndsWith
                    Case StringTrimType.RegularExpression
                        Return Commands.ReplaceCellValueStringOperator.RegularExpression
                    Case StringTrimType.RegularExpressionInverse
                        Return Commands.ReplaceCellValueStringOperator.RegularExpressionInverse
                    Case Else
                        Return Commands.ReplaceCellValueStringOperator.Contains
                End Select
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' All four checks must pass: non-empty table and column names, a recognised trim
                ' type and at least one trim value; e.g. TrimType "Suffix" resolves to Unknown and
                ' makes the item invalid.
                If String.IsNullOrEmpty(TableKeyOrName) Then
                    Return False
                End If
                If String.IsNullOrEmpty(ColumnKeyOrName) Then
                    Return False
                End If
                If TrimTypeResolved = StringTrimType.Unknown Then
                    Return False
                End If
                If TrimValues.Count = 0 Then
                    Return False
                End If
                Return True
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Shows the raw TrimType text rather than the resolved value; the DebuggerDisplay
            ' attribute uses this for the debugger view.
            Return $"{TableKeyOrName}.{ColumnKeyOrName} / {TrimType}"
        End Function

    End Class
End Namespace
