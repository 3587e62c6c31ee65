Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace TemplateItem
    Public MustInherit Class ValidationItemBase
        Inherits TemplateItemBase

        ''' <summary>
        ''' Gets the target for validation rule and resolves the name of the target item.
        ''' Target '[Value A]' returns target '[Value A]' and the name of the item 'Value A'.
        ''' </summary>
        ''' <param name="item">The name or the target of the item.</param>
        ''' <param name="resolvedItem">The resolved name of the item.</param>
        ''' <returns>The Template Editor target type for validation rule (value, column, variable).</returns>
        Protected Function GetTarget(item As String, ByRef resolvedItem As String) As Common.ValidationTarget
            Dim target As Common.ValidationTarget

            ' Null or empty input is not a column reference; it is passed through unchanged as a
            ' literal value.
            If String.IsNullOrEmpty(item) Then
                resolvedItem = item
                target = Common.ValidationTarget.Value
            Else
                ' Both brackets are required, so "[Value A" stays a literal value.
                If item.StartsWith("[") AndAlso item.EndsWith("]") Then
                    ' Only one outer bracket is stripped from each end: "[[A]]" gives "[A]", and
                    ' "[]" gives an empty name.
                    resolvedItem = item.Substring(1, item.Length - 2)
                    target = Common.ValidationTarget.Column
                Else
                    resolvedItem = item
                    target = Common.ValidationTarget.Value
                End If
            End If

            Return target
        End Function
    End Class
End Namespace
