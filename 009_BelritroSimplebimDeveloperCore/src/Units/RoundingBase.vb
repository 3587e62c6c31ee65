' Base for rounding settings; each subclass reports its RoundingType.
Namespace Units
    Public MustInherit Class RoundingBase


        Protected Sub New()
        End Sub

        Public MustOverride ReadOnly Property RoundingType As RoundingType
    End Class
End Namespace
