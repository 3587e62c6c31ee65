' Evaluates row queries against a data model and tests strings against match operators. Run
' recurses through branch queries, joining child results by union (OR) or intersection (AND). For
' a leaf row query it intersects the row sets produced by each query item, then runs expression
' items over the rows gathered so far, and finally applies the query's scope filter. MergeInto
' holds the shared "take the first result, intersect the rest" step. ResolveStringMatch handles
' one comparison per StringOperator, and each negated operator is the inverse of its positive one.
' Option Compare Text makes the plain Like below case-insensitive.
Option Compare Text

Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.CompilerServices

Imports Infragistics.Win

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query
    Partial Public NotInheritable Class Engine

        Private Shared sComparisonInitialized As Boolean
        Private Shared sComparison As StringComparison

        Private Sub New()

        End Sub

        ''' <summary>
        ''' Returns Nothing only when the query is neither a branch nor a row query. Every branch or
        ''' row-query path ends with a collection, possibly empty.
        ''' </summary>
        Public Shared Function Run(ByVal query As ModelRowQueryBase) As RowCollection

            Dim result As RowCollection = Nothing

            Dim dataModel As Model = query.Model

            If TypeOf query Is ModelRowQueryBranch Then

                Dim branch As ModelRowQueryBranch = query

                Dim someRows As RowCollection = Nothing

                For Each subQuery As ModelRowQueryBase In branch.Items
                    Dim otherRows As RowCollection = Run(subQuery)
                    ' A Nothing child result counts as empty. Under AND this empties the whole
                    ' branch, and under OR it adds nothing.
                    If otherRows Is Nothing Then otherRows = New RowCollection
                    Select Case branch.LogicalOperator
                        ' The first child's collection becomes the accumulator itself. Later OR
                        ' children are added into it, so that first child object is mutated.
                        Case QueryBranchLogic.OR
                            If someRows Is Nothing Then
                                someRows = otherRows
                            Else
                                someRows.Add(otherRows)
                            End If

                        Case QueryBranchLogic.AND
                            If someRows Is Nothing Then
                                someRows = otherRows
                            Else
                                someRows.IntersectWith(otherRows)
                            End If

                            ' An empty intersection cannot grow again under AND, so the remaining
                            ' children are skipped.
                            If someRows.Count = 0 Then Exit For
                    End Select
                Next
                result = someRows

            ElseIf TypeOf query Is ModelRowQuery Then

                Dim rowQuery As ModelRowQuery = query

                Dim someRows As RowCollection = Nothing

                ' An invalid query only writes a trace line. someRows stays Nothing, so the empty
                ' collection created below is returned.
                If Not rowQuery.IsValid Then
                    Trace.WriteLine(My.GetResxString("", rowQuery.Name))
                ElseIf rowQuery.IsScopeOnly Then
                    ' Scope-only queries skip item evaluation and the later scope filter. A copy
                    ' is returned as a RowCollection rather than the read-only scope rows
                    ' themselves.
                    Return CType(rowQuery.GetScopeRows(dataModel), RowCollection).Copy()
                Else

                    Dim relations As TableCollection = rowQuery.Relations

                    ' With no items, the result is every row of every related table, joined by
                    ' union. With neither items nor relations, the result is empty.
                    If rowQuery.QueryItems.Count = 0 Then

                        If relations.Count = 0 Then Return New RowCollection

                        someRows = New RowCollection

                        For Each modelTable As Table In relations
                            someRows.Add(modelTable.Rows)
                        Next
                    Else

                        ' First pass over the items. Most item kinds are intersected through
                        ' MergeInto, so a row must satisfy every item. Expression items are left
                        ' for the second pass.
                        For Each queryItem As QueryItemBase In rowQuery.QueryItems

                            If TypeOf queryItem Is ResolvedRowQueryItem Then
                                If someRows Is Nothing Then
                                    someRows = CType(CType(queryItem, ResolvedRowQueryItem).Resolve(dataModel), RowCollection)
                                Else
                                    someRows.IntersectWith(CType(CType(queryItem, ResolvedRowQueryItem).Resolve(dataModel), RowCollection))
                                End If
                            ElseIf TypeOf queryItem Is Actor3DQueryItem Then
                                ' Actor3D items join by union, not intersection. An empty
                                ' reference list only ensures someRows exists and never removes
                                ' rows already gathered.
                                Dim values As ReferenceValueList = dataModel.GetReferenceList(CType(queryItem, Actor3DQueryItem).Identity)
                                If values.Count = 0 Then
                                    If someRows Is Nothing Then someRows = New RowCollection
                                Else
                                    Dim otherRows As New RowCollection(values, dataModel)
                                    ' SyncRelations runs only when the query has relations. With
                                    ' no relations, the rows built from the reference list are
                                    ' used as they are.
                                    If relations.Count > 0 Then otherRows.SyncRelations(relations)
                                    If someRows Is Nothing Then
                                        someRows = otherRows
                                    ElseIf otherRows.Count > 0 Then
                                        someRows.Add(otherRows)
                                    End If
                                End If
                            ElseIf TypeOf queryItem Is StringValueQueryItem Then
                                Dim query2 As StringValueQueryItem = queryItem
                                ' Binds the string values to the given columns. The exact,
                                ' inverted and case-sensitive flags are passed through unchanged.
                                Dim otherRows As RowCollection = dataModel.Factory.Bind(query2.Values, query2.Exact, query2.Inverted, query2.CaseSensitive, dataModel, query2.ColumnIdentities, relations)

                                ' Rows from GetValueProvider for each column are unioned in when
                                ' Inverted differs from IncludeEmpty. For example, Inverted=True
                                ' with IncludeEmpty=False adds them, and so does False/True.
                                ' True/True and False/False add nothing.
                                If query2.Inverted AndAlso Not query2.IncludeEmpty Then

                                    For Each column As IdentityBase In query2.ColumnIdentities
                                        otherRows.Add(GetValueProvider(column, relations, dataModel))
                                    Next
                                End If

                                If Not query2.Inverted AndAlso query2.IncludeEmpty Then
                                    For Each column As IdentityBase In query2.ColumnIdentities
                                        otherRows.Add(GetValueProvider(column, relations, dataModel))
                                    Next
                                End If

                                ' The other value item kinds below follow the same pattern. Each
                                ' runs against the model and relations, and its rows are
                                ' intersected through MergeInto.
                                MergeInto(otherRows, someRows)
                            ElseIf TypeOf queryItem Is BooleanValueQueryItem Then
                                Dim otherRows As RowCollection = CType(queryItem, BooleanValueQueryItem).Run(dataModel, relations)

                                MergeInto(otherRows, someRows)
                            ElseIf TypeOf queryItem Is LogicalValueQueryItem Then
                                Dim otherRows As RowCollection = CType(queryItem, LogicalValueQueryItem).Run(dataModel, relations)

                                MergeInto(otherRows, someRows)
                            ElseIf TypeOf queryItem Is IntegerValueQueryItem Then
                                Dim otherRows As RowCollection = CType(queryItem, IntegerValueQueryItem).Run(dataModel, relations)

                                MergeInto(otherRows, someRows)
                            ElseIf TypeOf queryItem Is DoubleValueQueryItem Then
                                Dim otherRows As RowCollection = CType(queryItem, DoubleValueQueryItem).Run(dataModel, relations)

                                MergeInto(otherRows, someRows)
                            ElseIf TypeOf queryItem Is MeasureValueQueryItem Then
                                Dim otherRows As RowCollection = CType(queryItem, MeasureValueQueryItem).Run(dataModel, relations)

                                MergeInto(otherRows, someRows)
                            ElseIf TypeOf queryItem Is DateValueQueryItem Then
                                Dim otherRows As RowCollection = CType(queryItem, DateValueQueryItem).Run(dataModel, relations)

                                MergeInto(otherRows, someRows)
                            ElseIf TypeOf queryItem Is DateTimeValueQueryItem Then
                                Dim otherRows As RowCollection = CType(queryItem, DateTimeValueQueryItem).Run(dataModel, relations)

                                MergeInto(otherRows, someRows)
                            ElseIf TypeOf queryItem Is TimeOfDayValueQueryItem Then
                                Dim otherRows As RowCollection = CType(queryItem, TimeOfDayValueQueryItem).Run(dataModel, relations)

                                MergeInto(otherRows, someRows)
                            End If
                        Next

                        ' Expression items run only after every other item. They receive the
                        ' current candidate set, which may still be Nothing if no other item ran.
                        ' Their output is then intersected into that set.
                        For Each queryItem As QueryItemBase In rowQuery.QueryItems
                            If TypeOf queryItem Is ExpressionQueryItem Then
                                Dim otherRows As RowCollection = CType(queryItem, ExpressionQueryItem).Run(dataModel, someRows, relations)

                                MergeInto(otherRows, someRows)
                            End If
                        Next
                    End If
                End If

                ' The scope filter applies only to a non-Nothing result. A Nothing result becomes
                ' an empty collection, so there is nothing to filter.
                If someRows Is Nothing Then
                    someRows = New RowCollection
                ElseIf rowQuery.HasScope Then
                    Dim scopeRows As RowReadOnlyCollection = rowQuery.GetScopeRows(dataModel)
                    someRows.Filter(scopeRows)
                End If

                result = someRows

            End If

            Return result

        End Function

        ''' <summary>
        ''' ByRef lets the first merged result replace the caller's Nothing variable. Each later
        ''' call intersects into that same collection. The Object argument is converted to
        ''' RowCollection on assignment.
        ''' </summary>
        Private Shared Sub MergeInto(ByVal this As Object, ByRef collection As RowCollection)

            If collection Is Nothing Then
                collection = this
            Else
                collection.IntersectWith(this)
            End If

        End Sub

        ''' <summary>
        ''' Returns whether haystack satisfies operator for needle. Every positive operator except
        ''' Equal returns False when either string is null or empty. Because each Not* operator
        ''' negates its positive form, it returns True in those cases. For example, NotContains with
        ''' an empty haystack returns True.
        ''' </summary>
        Public Shared Function ResolveStringMatch(ByVal haystack As String, ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean, ByVal needle As String) As Boolean
            Dim index As Integer
            Dim regexMatch As Match

            Select Case [operator]
                Case StringOperator.Contains

                    If String.IsNullOrEmpty(haystack) Then Return False

                    ' An empty needle never matches here, even though String.IndexOf with an empty
                    ' string would report position 0.
                    If String.IsNullOrEmpty(needle) Then Return False

                    If caseSensitive Then
                        Return haystack.IndexOf(needle) >= 0
                    Else
                        Return haystack.IndexOf(needle, IgnoreCaseComparison) >= 0
                    End If

                Case StringOperator.NotContains
                    Return Not ResolveStringMatch(haystack, StringOperator.Contains, caseSensitive, needle)

                Case StringOperator.Like

                    If String.IsNullOrEmpty(haystack) Then Return False

                    If String.IsNullOrEmpty(needle) Then Return False

                    If caseSensitive Then
                        ' Case-sensitive Like uses a binary comparison explicitly. The plain Like
                        ' operator would otherwise follow Option Compare Text and ignore case.
                        Return LikeOperator.LikeString(haystack, needle, CompareMethod.Binary)
                    Else
                        Return haystack Like needle
                    End If

                Case StringOperator.NotLike
                    Return Not ResolveStringMatch(haystack, StringOperator.Like, caseSensitive, needle)

                Case StringOperator.Match

                    If String.IsNullOrEmpty(haystack) Then Return False

                    If String.IsNullOrEmpty(needle) Then Return False

                    If caseSensitive Then
                        ' The needle is treated as a regular expression pattern. A malformed
                        ' pattern makes Regex.Match throw instead of returning False.
                        regexMatch = Regex.Match(haystack, needle)
                    Else
                        regexMatch = Regex.Match(haystack, needle, RegexOptions.IgnoreCase)
                    End If

                    Return regexMatch.Success

                Case StringOperator.NotMatch
                    Return Not ResolveStringMatch(haystack, StringOperator.Match, caseSensitive, needle)

                Case StringOperator.StartsWith

                    If String.IsNullOrEmpty(haystack) Then Return False

                    If String.IsNullOrEmpty(needle) Then Return False

                    If caseSensitive Then
                        ' The test is whether the first occurrence sits at position 0. For
                        ' "abcabc" with needle "bc", IndexOf gives 1, so the result is False.
                        Return haystack.IndexOf(needle) = 0
                    Else
                        Return haystack.IndexOf(needle, IgnoreCaseComparison) = 0
                    End If

                Case StringOperator.NotStartsWith

                    Return Not ResolveStringMatch(haystack, StringOperator.StartsWith, caseSensitive, needle)

                Case StringOperator.EndsWith

                    If String.IsNullOrEmpty(haystack) Then Return False

                    If String.IsNullOrEmpty(needle) Then Return False

                    ' The needle must end exactly at the haystack's last character. For "abcab"
                    ' and "ab", index is 5 - 2 = 3 and LastIndexOf returns 3, so the result is
                    ' True.
                    index = Len(haystack) - Len(needle)

                    ' A needle longer than the haystack gives a negative index and cannot match.
                    If index < 0 Then Return False

                    If caseSensitive Then
                        Return haystack.LastIndexOf(needle) = index
                    Else
                        Return haystack.LastIndexOf(needle, IgnoreCaseComparison) = index
                    End If

                Case StringOperator.NotEndsWith

                    Return Not ResolveStringMatch(haystack, StringOperator.EndsWith, caseSensitive, needle)

                Case StringOperator.Equal

                    ' An empty or null haystack equals only an empty or null needle. A non-empty
                    ' haystack against a null needle falls through to String.Equals, which returns
                    ' False.
                    If String.IsNullOrEmpty(haystack) Then Return String.IsNullOrEmpty(needle)

                    If caseSensitive Then
                        Return String.Equals(haystack, needle)
                    Else
                        Return String.Equals(haystack, needle, IgnoreCaseComparison)
                    End If

                Case StringOperator.NotEqual

                    Return Not ResolveStringMatch(haystack, StringOperator.Equal, caseSensitive, needle)

                ' Any operator value not listed above throws ArgumentException, with a message
                ' built from the resource lookup.
                Case Else
                    Throw New ArgumentException(My.GetResxString("ErrUnsupporedStringComparisonOperator", [operator]), "ErrUnsupporedStringComparisonOperatorTitle")

            End Select

        End Function

    End Class

End Namespace
