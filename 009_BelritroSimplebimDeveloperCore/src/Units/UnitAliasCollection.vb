' Keeps unit aliases grouped by base unit, with one set per base unit, and looks them up by symbol
' or by unit type. Add creates a base unit's set on first use. TryGetUnitAlias searches every set
' no matter which base unit it belongs to. GetUnitTypeAliases flattens only the sets whose base
' unit has the requested type.
Namespace Units
    Public Class UnitAliasCollection

#Region "Private fields"
        Private ReadOnly _aliases As Dictionary(Of UnitDefinitionBase, HashSet(Of UnitAlias))
#End Region

#Region "Constructors"
        Friend Sub New()
            _aliases = New Dictionary(Of UnitDefinitionBase, HashSet(Of UnitAlias))
        End Sub
#End Region

#Region "Public methods"
        Friend Sub Add(symbol As String, baseUnit As UnitDefinitionBase, factor As Integer)
            Dim [alias] As UnitAlias = Nothing
            Dim aliases As HashSet(Of UnitAlias) = Nothing
            [alias] = New UnitAlias(symbol, baseUnit, factor)
            If (Not _aliases.TryGetValue(baseUnit, aliases)) Then
                aliases = New HashSet(Of UnitAlias)
                _aliases.Add(baseUnit, aliases)
            Else
                ' HashSet.Add keeps an existing equal element, so the old alias is removed first
                ' and the new factor wins. Aliases are equal when they share a base unit and their
                ' symbols match ignoring case: adding "FT" after "ft" under the same base replaces
                ' it.
                If (aliases.Contains([alias])) Then
                    aliases.Remove([alias])
                End If
            End If
            aliases.Add([alias])
        End Sub

        Friend Function TryGetUnitAlias(symbol As String, ByRef [alias] As UnitAlias) As Boolean
            ' Matching ignores case. If the same symbol exists under several base units, the first
            ' one met in dictionary enumeration order is returned.
            For Each entry In _aliases
                For Each itm In entry.Value
                    If (itm.Symbol.Equals(symbol, StringComparison.OrdinalIgnoreCase)) Then
                        [alias] = itm
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

        Friend Function GetUnitTypeAliases(unitType As UnitType) As List(Of UnitAlias)
            Dim unitAliases = New List(Of UnitAlias)
            For Each entry In _aliases
                If (entry.Key.UnitType = unitType) Then
                    For Each itm In entry.Value
                        unitAliases.Add(itm)
                    Next
                End If
            Next
            Return unitAliases
        End Function
#End Region
    End Class
End Namespace
