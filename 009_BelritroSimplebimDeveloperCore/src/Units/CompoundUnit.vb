' Abstract base for compound units; it passes only the unit type on to UnitDefinitionBase.
Namespace Units

    ''' <summary>
    ''' Compound unit definition.
    ''' </summary>
    Public MustInherit Class CompoundUnit
        Inherits UnitDefinitionBase

        Public Sub New(unitType As UnitType)
            MyBase.New(unitType)
        End Sub

    End Class

End Namespace
