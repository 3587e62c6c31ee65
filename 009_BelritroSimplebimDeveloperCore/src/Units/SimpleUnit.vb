' Unit base storing a UnitType; subclasses expose their unit-name enum as an integer.
Namespace Units
    Public MustInherit Class SimpleUnit
        Inherits UnitDefinitionBase

        Public Sub New(unitType As UnitType)
            MyBase.New(unitType)
        End Sub


        Friend MustOverride Function UnitNameId() As Integer

    End Class
End Namespace
