' Keeps the unit state for numeric measure columns: a unit type, plus an optional column-specific
' unit override. The effective unit is the override if one is set, otherwise the model's unit for
' the type. Setting or removing an override goes through ConvertToUnitInternal(newUnit,
' keepUnitOverride). That method checks convertibility, lets the derived class rewrite cell values
' through the MustOverride hook, and only then records the new unit.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Units
Namespace DataModel.Columns
''' <summary>
''' Die Basisklasse für Spalten mit Maßzahlenwerten
''' </summary>
Public MustInherit Class MeasureValueColumnBase
    Inherits ColumnBase
    ''' <summary>
    ''' Set through SetUnitTypeInternal, and used whenever no override exists.
    ''' </summary>
    Private _referencedUnitType As UnitType
    ''' <summary>
    ''' The override; Nothing means the model's unit for _referencedUnitType applies.
    ''' </summary>
    Private _referencedUnit As UnitDefinitionBase


    ''' <summary>
    ''' Ruft ab, welcher Einheitstyp dieser Spalte zugeordnet ist.
    ''' </summary>
    ''' <returns>Der Einheitstyp der Spalte</returns>
    Public ReadOnly Property UnitType As UnitType
        Get
            ' An override's own UnitType wins over _referencedUnitType, even if the two differ.
            If _referencedUnit Is Nothing Then
                Return _referencedUnitType
            Else
                Return _referencedUnit.UnitType
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruft die Maßeinheit der Spalte ab.
    ''' </summary>
    ''' <returns>Die Maßeinheit der Spalte</returns>
    Public ReadOnly Property Unit As UnitDefinitionBase
        Get
            If _referencedUnit Is Nothing Then
                ' This can be Nothing when the model has no unit for the type, which UnitSymbol
                ' and SetUnitOverride check for.
                Return Model.GetUnit(_referencedUnitType)
            Else
                Return _referencedUnit
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ruft das Symbol der Spalteneinheit ab.
    ''' Hat die Spalte keinen Einheitstyp, wird ein Strichsymbol zurückgegeben.
    ''' </summary>
    Public ReadOnly Property UnitSymbol As String
        Get
            ' This switches on the stored type, not the override's type, so None gives "-" even
            ' with an override. Custom without an override gives "???".
            Select Case _referencedUnitType
                Case UnitType.None
                    Return "-"
                Case UnitType.Custom
                    If HasUnitOverride Then Return _referencedUnit.UnitSymbol
                    Return "???"
            End Select
            ' For all other types this returns the effective unit's symbol, or "???" if the model
            ' supplies none.
            Dim effectiveUnit As UnitDefinitionBase = Unit
            If effectiveUnit Is Nothing Then Return "???"
            Return effectiveUnit.UnitSymbol
        End Get
    End Property


    ''' <summary>
    ''' Only the field changes; existing cell numbers are not converted.
    ''' </summary>
    Friend Sub SetUnitTypeInternal(unitType As UnitType)
        _referencedUnitType = unitType

    End Sub

    ''' <summary>
    ''' Ruft einen Wert ab, ob die Spalte eine spaltenspezifische Einheit hat.
    ''' </summary>
    Public ReadOnly Property HasUnitOverride As Boolean
        Get
            Return _referencedUnit IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Legt eine spaltenspezifische Einheit fest.
    ''' </summary>
    ''' <param name="unit">Einheit</param>
    ''' <returns>true, wenn Einheit zugewiesen werden konnte</returns>
    Public Function SetUnitOverride(unit As UnitDefinitionBase) As Boolean
        ' Nothing means clear: the result is True only if there was an override to remove.
        If unit Is Nothing Then
            If HasUnitOverride Then
                RemoveUnitOverride()
                Return True
            End If
            Return False
        End If
        ' With no effective unit there is nothing to convert from, so the override is stored
        ' without touching any cells.
        If Me.Unit Is Nothing Then
            _referencedUnit = unit
            Return True
        End If
        ' If the units are incompatible, this returns False and leaves both the values and the
        ' unit unchanged.
        Return ConvertToUnit(unit)
    End Function

    ''' <summary>
    ''' Entfernt die spaltenspezifische Einheit.
    ''' </summary>
    Public Sub RemoveUnitOverride()
        Dim newReferencedUnit As UnitDefinitionBase
        newReferencedUnit = Model.GetUnit(_referencedUnitType)
        If newReferencedUnit IsNot Nothing Then
            ' The comparison is by reference; cells are converted only when the override differs
            ' from the model unit and the column holds values.
            If _referencedUnit IsNot newReferencedUnit Then
                If HasValues Then
                    ConvertToUnitInternal(newReferencedUnit)
                End If
            End If
        End If
        ' The override is cleared even when the model has no unit for the type and no conversion
        ' happened.
        _referencedUnit = Nothing
    End Sub

    Public Function ConvertToUnit(newUnit As UnitDefinitionBase) As Boolean
        Return ConvertToUnitInternal(newUnit, True)
    End Function

    Protected MustOverride Function ConvertToUnitInternal(newUnit As UnitDefinitionBase) As Boolean

    ''' <summary>
    ''' Assigning the unit last keeps Unit at the old unit while the derived hook converts cells.
    ''' With keepUnitOverride False, the cells are converted but the stored unit is left as it was.
    ''' </summary>
    Friend Function ConvertToUnitInternal(newUnit As UnitDefinitionBase, keepUnitOverride As Boolean) As Boolean
        If newUnit Is Nothing Then
            Throw New ArgumentNullException("newUnit", "Column unit cannot be set to null value.")
        End If
        Dim currentUnit As UnitDefinitionBase
        currentUnit = Unit
        ' This happens when there is neither an override nor a model unit for the type.
        If currentUnit Is Nothing Then Throw New InvalidOperationException("no current unit")
        If Not Application.UnitUtility.CanConvertMeasureValue(currentUnit, newUnit) Then
            Return False
        End If
        ' An empty column skips the hook but still takes the new unit.
        If HasValues Then
            If Not ConvertToUnitInternal(newUnit) Then
                Return False
            End If
        End If
        If keepUnitOverride Then
            _referencedUnit = newUnit
        End If
        Return True
    End Function

    Friend Overrides ReadOnly Property ColumnTypeAsString As String
        Get
            Return "Measure value"
        End Get
    End Property

    Public Overrides ReadOnly Property ColumnType As ColumnType
        Get
            Return ColumnType.MeasureValue
        End Get
    End Property

    Public Overrides ReadOnly Property IsNumericColumn As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsReferenceColumn As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace
