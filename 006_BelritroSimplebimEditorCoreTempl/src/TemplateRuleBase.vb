' Gives template rules a shared helper that parses operator text into a StringOperator, so symbol
' and word spellings map to the same operator. It follows the Try pattern, reporting success
' through its return value instead of throwing.
Imports Belritro.Simplebim.Developer.Core

Public MustInherit Class TemplateRuleBase

    Protected Function TryGetOperatorFromString(ByVal operatorValue As String, ByRef [operator] As Developer.Core.DataCube.Query.StringOperator) As Boolean
        Dim result As Boolean
        ' Trim and ToUpper make " contains " match CONTAINS, but an operatorValue of Nothing
        ' throws here instead of returning False.
        Select Case operatorValue.ToUpper.Trim
            Case "=", "EQUALS", "EQUAL"
                [operator] = DataCube.Query.StringOperator.Equals
                result = True
            Case "<>", "NOTEQUALS", "NOTEQUAL"
                [operator] = DataCube.Query.StringOperator.NotEquals
                result = True
            Case "CONTAINS"
                [operator] = DataCube.Query.StringOperator.Contains
                result = True
            Case "NOTCONTAINS"
                [operator] = DataCube.Query.StringOperator.NotContains
                result = True
            Case "STARTSWITH"
                [operator] = DataCube.Query.StringOperator.StartsWith
                result = True
            Case "NOTSTARTSWITH"
                [operator] = DataCube.Query.StringOperator.NotStartsWith
                result = True
            Case "ENDSWITH"
                [operator] = DataCube.Query.StringOperator.EndsWith
                result = True
            Case "NOTENDSWITH"
                [operator] = DataCube.Query.StringOperator.NotEndsWith
                result = True
            ' Unrecognised text returns False and leaves [operator] unchanged, so callers must
            ' check the result before using it.
            Case Else
                result = False
        End Select

        Return result
    End Function

End Class
