' Works out the model's effective user unit for each unit type and pushes a changed user unit onto
' the columns and row group properties that use that unit type. Each resolved property first calls
' resolveUnits, then prefers the unit in UserUnits, then the model's own unit, then a fixed
' default. The matching HasResolved property is True exactly when one of the first two sources
' supplies the unit. GetUserUnitResolved dispatches on the unit type to these properties, and
' setUserUnitToUnitAndScaleProperty walks tables, row group categories and row groups in turn.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel
Partial Public NotInheritable Class Model

#Region "User unit"
    ''' <summary>
    ''' Replaces oldUnit with newUnit across the model. Count units are never propagated, and an
    ''' unchanged unit returns at once, so nothing is rescaled for no reason.
    ''' </summary>
    Private Sub setUserUnitToUnitAndScaleProperty(oldUnit As UnitDefinitionBase, newUnit As UnitDefinitionBase)

      Me.resolveUnits()

      If TypeOf oldUnit Is CountUnit Then
        Return
      End If

      If oldUnit.Equals(newUnit) Then
        Return
      End If

      For Each table In Me.Tables
        For Each column In table.Columns
          If TypeOf column Is MeasureValueColumnBase Then
            Dim measureColumn = DirectCast(column, MeasureValueColumnBase)
            ' Locked columns keep their unit, and a column already in newUnit is skipped, so
            ' setUnitAndScale runs only on unlocked columns of oldUnit's type whose unit actually
            ' changes.
            If Not measureColumn.IsUnitLocked _
              AndAlso measureColumn.UnitType = oldUnit.UnitType _
              AndAlso Not measureColumn.Unit.Equals(newUnit) Then
              setUnitAndScale(measureColumn, newUnit, False)
            End If
          End If
        Next
      Next

      'Row group category property
      For Each tableGroupCategory In Me.RowGroupCategories
        For Each tableGroupProperty In tableGroupCategory.Properties
          If tableGroupProperty.ColumnType = ColumnType.MeasureValue Then
            ' Category properties are matched on newUnit's unit type rather than oldUnit's, and
            ' SetUnit is called even when the property already holds newUnit.
            If tableGroupProperty.UnitType = newUnit.UnitType Then
              tableGroupProperty.SetUnit(newUnit, Me)
            End If
          End If
        Next
      Next

      'RowGroup property
      For Each rowGroup In Me.RowGroups
        For Each rowGroupProperty As RowGroupProperty In rowGroup.Properties
          ' Calculated properties are left out here; the calculation loop below updates them
          ' through ChangeUnit instead of SetUnit.
          If Not rowGroup.Properties.IsCalculatedProperty(rowGroupProperty) Then
            If rowGroupProperty.Definition.ColumnType = ColumnType.MeasureValue Then
              If rowGroupProperty.Definition.UnitType = newUnit.UnitType Then
                rowGroupProperty.Definition.SetUnit(newUnit, Me)
              End If
            End If
          End If
        Next
      Next

      'Calculation property
      For Each rowGroup In Me.RowGroups
        For Each calculationProperty As RowGroupProperty In rowGroup.Properties
          If calculationProperty.Definition.ColumnType = ColumnType.MeasureValue Then
            If calculationProperty.IsCalculated Then
              If calculationProperty.Definition.UnitType = oldUnit.UnitType Then
                ' A calculated property already in newUnit is skipped, so ChangeUnit only runs on
                ' a real change.
                If calculationProperty.Definition.GetUnit(Me).Equals(newUnit) Then Continue For
                calculationProperty.ChangeUnit(newUnit, Me)
              End If
            End If
          End If
        Next
      Next
    End Sub


    Public Function GetUserUnitResolved(unitType As UnitType) As UnitDefinitionBase
      Me.resolveUnits()
      ' A unit type not listed here gives Nothing, so callers must be ready for a null result.
      Select Case unitType
        Case UnitType.CountUnit : Return Me.UserCountUnitResolved
        Case UnitType.LengthUnit : Return Me.UserLengthUnitResolved
        Case UnitType.AreaUnit : Return Me.UserAreaUnitResolved
        Case UnitType.VolumeUnit : Return Me.UserVolumeUnitResolved
        Case UnitType.TimeUnit : Return Me.UserTimeUnitResolved
        Case UnitType.MassUnit : Return Me.UserMassUnitResolved
        Case UnitType.CurrencyUnit : Return Me.UserCurrencyUnitResolved
        Case UnitType.ElectricPotentialUnit : Return Me.UserElectricPotentialUnitResolved
        Case UnitType.ThermodynamicTemperatureUnit : Return Me.UserThermodynamicTemperatureUnitResolved
        Case UnitType.PressureUnit : Return Me.UserPressureUnitResolved
        Case UnitType.Wavenumber : Return Me.UserWavenumberUnitResolved
        Case UnitType.SpecificVolumeUnit : Return Me.UserSpecificVolumeUnitResolved
        Case UnitType.AccelerationUnit : Return Me.UserAccelerationUnitResolved
        Case Else
          Return Nothing
      End Select
    End Function

    Public ReadOnly Property UserCountUnitResolved As CountUnit
      Get
        Me.resolveUnits()
        ' With no count unit in UserUnits or on the model, a new Piece unit is returned. It is
        ' built fresh on every call.
        If UserUnits.HasCountUnit Then Return UserUnits.CountUnit
        If Me.HasCountUnit Then Return Me.CountUnit
        Return New CountUnit(CountUnitName.Piece)
      End Get
    End Property

    Public ReadOnly Property HasResolvedUserCountUnit As Boolean
      Get
        Me.resolveUnits()
        ' Mirrors the fallback order of UserCountUnitResolved. False means that getter would
        ' return its Piece default.
        If UserUnits.HasCountUnit Then Return True
        If Me.HasCountUnit Then Return True
        Return False
      End Get
    End Property


    Public ReadOnly Property UserLengthUnitResolved As LengthUnit
      Get
        Me.resolveUnits()
        ' For example, if UserUnits has no length unit and the model's length unit is set, the
        ' model's unit is returned. If neither is set, a new Metre unit is returned.
        If UserUnits.HasLengthUnit Then Return UserUnits.LengthUnit
        If Me.HasLengthUnit Then Return Me.LengthUnit
        Return New LengthUnit(DimensionalUnitName.Metre)
      End Get
    End Property

    Public ReadOnly Property HasResolvedUserLengthUnit As Boolean
      Get
        Me.resolveUnits()
        If UserUnits.HasLengthUnit Then Return True
        If Me.HasLengthUnit Then Return True
        Return False
      End Get
    End Property

    Public ReadOnly Property UserAreaUnitResolved As AreaUnit
      Get
        Me.resolveUnits()
        If UserUnits.HasAreaUnit Then Return UserUnits.AreaUnit
        If Me.HasAreaUnit Then Return Me.AreaUnit
        ' Like length, the area default is built from DimensionalUnitName.Metre.
        Return New AreaUnit(DimensionalUnitName.Metre)
      End Get
    End Property

    Public ReadOnly Property HasResolvedUserAreaUnit As Boolean
      Get
        Me.resolveUnits()
        If UserUnits.HasAreaUnit Then Return True
        If Me.HasAreaUnit Then Return True
        Return False
      End Get
    End Property

    Public ReadOnly Property UserVolumeUnitResolved As VolumeUnit
      Get
        Me.resolveUnits()
        If UserUnits.HasVolumeUnit Then Return UserUnits.VolumeUnit
        If Me.HasVolumeUnit Then Return Me.VolumeUnit
        ' The volume default is also built from DimensionalUnitName.Metre.
        Return New VolumeUnit(DimensionalUnitName.Metre)
      End Get
    End Property

    Public ReadOnly Property HasResolvedUserVolumeUnit As Boolean
      Get
        Me.resolveUnits()
        If UserUnits.HasVolumeUnit Then Return True
        If Me.HasVolumeUnit Then Return True
        Return False
      End Get
    End Property


    Public ReadOnly Property UserMassUnitResolved As MassUnit
      Get
        Me.resolveUnits()
        If UserUnits.HasMassUnit Then Return UserUnits.MassUnit
        If Me.HasMassUnit Then Return Me.MassUnit
        ' Kilogram is used only when neither UserUnits nor the model defines a mass unit.
        Return New MassUnit(MassUnitName.Kilogram)
      End Get
    End Property

    Public ReadOnly Property HasResolvedUserMassUnit As Boolean
      Get
        ' Calls resolveUnits first, so the answer reflects the same state the resolved getter
        ' would see.
        Me.resolveUnits()
        If UserUnits.HasMassUnit Then Return True
        If Me.HasMassUnit Then Return True
        Return False
      End Get
    End Property

#End Region

  End Class
End Namespace
