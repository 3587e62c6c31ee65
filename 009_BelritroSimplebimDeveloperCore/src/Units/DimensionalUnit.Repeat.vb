' Abstract simple unit holding a DimensionalUnitName, which UnitNameValue returns as its
' underlying integer.
Namespace Units
  Public MustInherit Class DimensionalUnit
    Inherits SimpleUnit

    Public ReadOnly Property UnitName As DimensionalUnitName

    Friend Overrides ReadOnly Property UnitNameValue As Integer
      Get
        Return UnitName
      End Get
    End Property

  End Class
End Namespace
