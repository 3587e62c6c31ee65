Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.Comparers
    Friend Class FunctionComparer(Of T)
        Implements IComparer(Of T)

        Private ReadOnly mComparison As Comparison(Of T)

        Public Sub New(ByVal Func As Comparison(Of T))
            mComparison = Func
        End Sub

        Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements IComparer(Of T).Compare
            ' The sign of the result comes straight from the wrapped delegate.
            Return mComparison.Invoke(x, y)
        End Function
    End Class
End Namespace
