' Abstract unit base that forwards its unit type to UnitDefinitionBase.
Namespace Units
  Public MustInherit Class CompoundUnit
    Inherits UnitDefinitionBase

    Public Sub New(unitType As UnitType)
      MyBase.New(unitType)
    End Sub

  End Class

End Namespace
