' Abstract base for dimensional units; it stores one DimensionalUnitName that subclasses such as
' AreaUnit pair with their own UnitType.
Namespace Units

    ''' <summary>
    ''' Dimensional unit definition.
    ''' </summary>
    Public MustInherit Class DimensionalUnit
        Inherits SimpleUnit

        Private ReadOnly m_UnitName As DimensionalUnitName

        ''' <summary>
        ''' The constructor is protected, so only subclasses choose the UnitType; the ReadOnly field
        ''' keeps the name fixed for the life of the instance.
        ''' </summary>
        Protected Sub New(unitType As UnitType, unitName As DimensionalUnitName)
            MyBase.New(unitType)
            Me.m_UnitName = unitName
        End Sub

        Public ReadOnly Property UnitName() As DimensionalUnitName
            Get
                Return m_UnitName
            End Get
        End Property

        Friend Overrides Function UnitNameId() As Integer
            Return m_UnitName
        End Function

        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return (UnitName = DimensionalUnitName.Unknown)
            End Get
        End Property

    End Class

End Namespace
