' Sorts columns so that special columns come first, in descending Special order, followed by the
' remaining columns in Name order.
Namespace TableWrapper
    Public Class ColumnWrapperNameComparer
        Implements IComparer(Of Column)

        Public Overloads Function Compare(ByVal x As Column, ByVal y As Column) As Integer Implements IComparer(Of Column).Compare
            ' When both columns are special, a larger Special value sorts first.
            If x.IsSpecial And y.IsSpecial Then
                Return y.Special.CompareTo(x.Special)
            Else
                If x.IsSpecial Then
                    Return -1
                ElseIf y.IsSpecial Then
                    Return 1
                End If
            End If

            Return (x.Name.CompareTo(y.Name))


        End Function

    End Class
End Namespace
