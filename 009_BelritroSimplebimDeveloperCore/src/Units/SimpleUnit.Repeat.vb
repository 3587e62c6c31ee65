' Base for units described by one enum name, which each must expose as an integer.
Namespace Units
Public MustInherit Class SimpleUnit
    Inherits UnitDefinitionBase

#Region "Constructors"

    Public Sub New(unitType As UnitType)
        MyBase.New(unitType)
    End Sub

#End Region

#Region "Properties"

    Friend MustOverride ReadOnly Property UnitNameValue As Integer

#End Region

End Class
End Namespace
