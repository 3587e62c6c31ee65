' Abstract base for rounding settings. Each subclass reports its kind through RoundingType.
Namespace Units
Public MustInherit Class RoundingBase

#Region "Properties"
    Public MustOverride ReadOnly Property RoundingType As RoundingType
#End Region

#Region "Constructors"

    Protected Sub New()
    End Sub

#End Region

End Class
End Namespace
