' Wraps a ModelDlet that is created at construction, given its source Model through Initialize and
' exposed through InnerModel. Dispose releases it and clears the field, so InnerModel then returns
' Nothing.
Namespace DataModel

    Friend Class DimensionLeacheableEnumerator : Implements IDisposable
        Private myModel As Object
        Private myIsDisposed As Boolean

        Friend Sub New()
            myModel = New ModelDlet
        End Sub

        Friend Sub Initialize(ByVal original As Model)
            DirectCast(myModel, ModelDlet).Initialize(original)
        End Sub

        Friend ReadOnly Property InnerModel As ModelDlet
            Get
                Return DirectCast(myModel, ModelDlet)
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return myIsDisposed
            End Get
        End Property

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' The flag turns repeated Dispose calls into no-ops, so the inner model is disposed at
            ' most once.
            If Not IsDisposed Then
                DirectCast(myModel, ModelDlet).Dispose()
                myModel = Nothing
                myIsDisposed = True
            End If
        End Sub

    End Class

End Namespace
