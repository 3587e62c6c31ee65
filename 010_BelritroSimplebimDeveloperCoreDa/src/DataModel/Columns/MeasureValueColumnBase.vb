#Region " Imports "

Imports Belritro.Simplebim.Developer.Core.Units

#End Region

Namespace DataModel.Columns

   ''' <summary>
   ''' Base for numeric columns whose numbers carry a unit. _unitType is the model's unit type.
   ''' _unit is an optional override, and when set the stored numbers are in that unit.
   ''' </summary>
   Public MustInherit Class MeasureValueColumnBase
      Inherits ColumnBase

      Private _unitType As UnitType
      Private _unit As UnitDefinitionBase

      Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal unitType As UnitType, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
         MyBase.New(identity, parent, keyValue)
         _unitType = unitType
      End Sub

#Region " Unit Handling "

      ''' <summary> Returns the effective unit type for this column. The unit type is either the unit type of the specific unit assigned to this column or the (default) unit type of the model. </summary>
      Public ReadOnly Property UnitType() As UnitType
         Get
            ' An override's unit type takes precedence over the stored model type, which
            ' SetNewTypeForReplacedMeasure can change independently.
            If HasUnitOverride Then Return _unit.UnitType Else Return _unitType
         End Get
      End Property

      ''' <summary> Returns the unit of measure or Nothing if no unit has been set. </summary>
      Public ReadOnly Property Unit() As Core.Units.UnitDefinitionBase
         Get
            If HasUnitOverride Then Return _unit Else Return Me.Model.Units.GetUnit(_unitType)
         End Get
      End Property

      Public ReadOnly Property UnitSymbol() As String
         Get
            Dim currentUnit As Units.UnitDefinitionBase

            ' Switches on the stored model type, not the UnitType property. Unknown gives No_Unit
            ' even when an override is set. Other (a custom unit) has no model default, so only an override can
            ' supply a symbol.
            Select Case _unitType
               Case UnitType.Unknown
                  Return Simplebim.Developer.Texts.No_Unit
               Case UnitType.Other
                  If Not HasUnitOverride Then Return Simplebim.Developer.Texts.No_Unit
                  Return _unit.UnitSymbol
               Case Else
                  currentUnit = Me.Unit
                  If currentUnit Is Nothing Then
                     Return Simplebim.Developer.Texts.No_Unit
                  Else
                     Return currentUnit.UnitSymbol
                  End If
            End Select
         End Get
      End Property

      Friend Sub SetNewTypeForReplacedMeasure(ByVal value As UnitType)
         ' Changes only the model unit type. An existing override and the stored numbers are left
         ' as they are.
         _unitType = value
      End Sub

      ''' <summary> Returns True if a specific unit has been assigned to this column. </summary>
      Public ReadOnly Property HasUnitOverride() As Boolean
         Get
            Return (_unit IsNot Nothing)
         End Get
      End Property

      ''' <summary> Assigns a unit of measure other than the default unit type of the model, e.g. to display values in a different unit. If the column already has a unit, the numeric values are converted to the new unit. Passing Nothing removes an existing unit override. </summary>
      ''' <returns>True on success.</returns>
      Public Function SetUnitOverride(ByVal unit As Core.Units.UnitDefinitionBase) As Boolean
         If unit Is Nothing Then
            If Me.HasUnitOverride Then
               RemoveUnitOverride()
               Return True
            Else
               Return False
            End If
         ElseIf Me.Unit Is Nothing Then
            ' With no current unit there is nothing to convert from, so the override is only
            ' recorded and the numbers are taken as already being in it.
            _unit = unit
            Return True
         Else
            ' Returns False and keeps the old unit when the units cannot be converted.
            Return ConvertToUnit(unit)
         End If
      End Function

      ''' <summary> Removes the unit override and converts the numeric values back to the default unit of the model. </summary>
      Public Sub RemoveUnitOverride()
         Dim defaultUnit As Core.Units.UnitDefinitionBase = Me.Model.Units.GetUnit(Me._unitType)
         ' Without a model default unit, the override is dropped and the numbers are not
         ' converted.
         If defaultUnit IsNot Nothing Then
            If Not (_unit = defaultUnit) AndAlso Me.HasValues Then
               Me.ConvertToUnitInternal(defaultUnit)
            End If
         End If
         ' Cleared only after converting, because ConvertToUnitInternal reads Me.Unit as the
         ' source unit.
         _unit = Nothing
      End Sub

      ''' <summary> Tries to convert all numric values in the column to the given unit. Fails if no convertion is possible to other units of the same unit type. </summary>
      ''' <returns>True on success.</returns>
      Public Function ConvertToUnit(ByVal newUnit As Core.Units.UnitDefinitionBase) As Boolean
         Return TryUpdateUnit(newUnit, True)
      End Function

      ''' <returns>True on success.</returns>
      Friend Function TryUpdateUnit(ByVal newUnit As Core.Units.UnitDefinitionBase, ByVal updateUnit As Boolean) As Boolean
         If newUnit Is Nothing Then Throw New ArgumentNullException(NameOf(newUnit), "New unit cannot be nothing.")

         Dim oldUnit As Units.UnitDefinitionBase = Me.Unit
         ' Throws rather than returning False, because with no source unit the numbers have no
         ' known unit to convert from.
         If oldUnit Is Nothing Then Throw New InvalidOperationException(Belritro.Simplebim.Developer.Texts.RowHeaderColumns_CannotConvertUnit)

         ' Checked before any value is touched, so an impossible conversion leaves the column
         ' unchanged.
         If Not Application.UnitUtility.CanConvertMeasureValue(oldUnit, newUnit) Then
            Return False
         ElseIf Me.HasValues AndAlso Not Me.ConvertToUnitInternal(newUnit) Then
            Return False
         End If

         ' Set after the conversion because the conversion reads Me.Unit as the source unit. With
         ' updateUnit False the numbers are converted but the column keeps reporting the old unit,
         ' so the caller must set it.
         If updateUnit Then _unit = newUnit
         Return True
      End Function

      ''' <summary> Converts all values in the column to the desired unit. This is the internal sub, which does not check if all pre-conditions are met. </summary>
      Protected MustOverride Function ConvertToUnitInternal(ByVal newUnit As UnitDefinitionBase) As Boolean

#End Region

      Friend Overrides ReadOnly Property ColumnTypeAsString() As String
         Get
            Return Belritro.Simplebim.Developer.Texts.En_Column_MeasureValue_Ex
         End Get
      End Property

      Public Overrides ReadOnly Property ColumnType() As ColumnType
         Get
            Return ColumnType.MeasureValue
         End Get
      End Property

      Public Overrides ReadOnly Property IsNumericColumn() As Boolean
         Get
            Return True
         End Get
      End Property

      Public Overrides ReadOnly Property IsReferenceColumn() As Boolean
         Get
            Return False
         End Get
      End Property

   End Class

End Namespace
