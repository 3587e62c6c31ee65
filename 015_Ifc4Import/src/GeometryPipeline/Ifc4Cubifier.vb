' Classifies entities and compares positions for the geometry pipeline through three shared
' helpers that keep no state between calls. One decides from an entity's type name whether it
' belongs to a listed family and, if so, whether its exact type is accepted. Another reads one
' integer attribute of an entity and reports whether it is above zero. The third tests whether two
' points lie within a fixed distance of each other after converting every coordinate to
' millimetres. Entities are plain Long handles passed to interop calls, so callers must supply
' handles that are valid in the loaded model.
Imports Belritro.Simplebim.Developer.Core.Units
Imports Interop
Imports ResourceStrings

Namespace GeometryPipeline
Partial Friend Class Ifc4Cubifier

#Region " Functions "

#Region "Private Functions"

    ''' <summary>
    ''' Checks the entity's type in two stages, always ignoring case. First, the type name with a
    ''' prefix stripped is tested against a sequence of family prefixes. Then the first prefix that
    ''' matches decides the result, by comparing the full, unstripped type name with that family's
    ''' accepted names. Because the checks run in order, a base name that starts with two listed
    ''' prefixes is judged only by the earlier branch. A name that matches no prefix yields False.
    ''' </summary>
    Private Shared Function IsMatchingSection(ByVal model As Long, ByVal entity As Long) As Boolean

        Dim baseName As String = String.Empty
        Dim typeName As String = String.Empty

        ' The type name comes from the interop layer through the entity's type handle. The
        ' stripped base name below is used only for the prefix tests, never for the equality
        ' comparisons, which all use the full name.
        typeName = ArrayInterop.ArrayMarshal.GetTypeName(ListAccessor.GetEntityType(entity))
        baseName = Belritro.Simplebim.Developer.Core.Application.RemovePrefix(typeName, StringTable.GetString(3830), False)

        If StringStartsWith(baseName, StringTable.GetString(4990), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(3098), StringComparison.OrdinalIgnoreCase)
        End If

        ' Some names come from GetStringResource cast to String rather than from
        ' StringTable.GetString; DirectCast throws if that resource holds a value of another type.
        If baseName.StartsWith(DirectCast(GetStringResource(6112), String), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(6118), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(3840), StringComparison.OrdinalIgnoreCase) Then
            Return EqualsWithComparison(typeName, StringTable.GetString(6156), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(3932), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(6202), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(DirectCast(GetStringResource(6236), String), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6288), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(4178), StringComparison.OrdinalIgnoreCase) Then
            ' The 6118 name is accepted in this family as well as in the earlier branch, so it
            ' matches under either prefix.
            Return typeName.Equals(StringTable.GetString(6324), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6362), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6412), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6462), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6118), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6484), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6540), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6592), StringComparison.OrdinalIgnoreCase)
        End If

        ' This family is rejected outright, whatever the exact type name. Moving this branch below
        ' one whose prefix it also satisfies would change the result for such names.
        If baseName.StartsWith(StringTable.GetString(6612), StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        If baseName.StartsWith(StringTable.GetString(4348), StringComparison.OrdinalIgnoreCase) Then
            Return EqualsWithComparison(typeName, StringTable.GetString(6618), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(4456), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(6642), StringComparison.OrdinalIgnoreCase) OrElse
                   EqualsWithComparison(typeName, StringTable.GetString(6694), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(6740), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(6746), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6790), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(6824), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(6830), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(4706), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(6872), StringComparison.OrdinalIgnoreCase)
        End If

        If StringStartsWith(baseName, StringTable.GetString(6890), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(6896), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6932), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(6968), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(5040), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(7014), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(7036), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(7070), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(7104), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(7142), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(7168), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(5126), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(7196), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(StringTable.GetString(7264), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(5508), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(DirectCast(GetStringResource(5514), String), StringComparison.OrdinalIgnoreCase)
        End If

        If baseName.StartsWith(StringTable.GetString(5890), StringComparison.OrdinalIgnoreCase) Then
            Return typeName.Equals(StringTable.GetString(7344), StringComparison.OrdinalIgnoreCase) OrElse
                   typeName.Equals(DirectCast(GetStringResource(7376), String), StringComparison.OrdinalIgnoreCase) OrElse
                   EqualsWithComparison(typeName, StringTable.GetString(7428), StringComparison.OrdinalIgnoreCase)
        End If

        ' Unlike the branches above, this last prefix does not end the search on its own. The
        ' prefix and the exact name must both match to return True; a base name with this prefix
        ' but another type name falls through to the final False.
        If baseName.StartsWith(DirectCast(GetStringResource(7462), String), StringComparison.OrdinalIgnoreCase) AndAlso
           typeName.Equals(StringTable.GetString(7468), StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Looks up one named attribute on the entity, passing 2L as the lookup's third argument.
    ''' Returns True only when the lookup succeeds and the attribute's integer value is strictly
    ''' greater than zero; a missing attribute, zero or a negative value all give False.
    ''' </summary>
    Private Shared Function HasPositiveAttributeValue(ByVal entity As Long) As Boolean

        Dim attributeHandle As Long = 0L
        Dim attributeName As String = DirectCast(GetStringResource(2752), String)

        ' A zero return means the lookup failed, and attributeHandle is read only after a nonzero
        ' return.
        If ListAccessor.FindAttribute(entity, attributeName, 2L, attributeHandle) = 0L Then
            Return False
        End If

        If ListAccessor.GetIntegerValue(attributeHandle) > 0L Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Compares two points axis by axis after converting each coordinate from the model's reference
    ''' length unit into millimetres, and returns False if any axis differs by more than the
    ''' tolerance. All three axes are always evaluated, with no early exit. An axis is skipped and
    ''' counts as matching when its unit cannot be converted, so a unit with no millimetre
    ''' conversion makes the method return True.
    ''' </summary>
    Private Shared Function AreCoordinatesEquivalent(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model, ByVal firstX As Double, ByVal secondX As Double, ByVal firstY As Double, ByVal secondY As Double, ByVal firstZ As Double, ByVal secondZ As Double) As Boolean

        Dim modelUnit As LengthUnit = Nothing
        Dim secondValue As Double = 0.0
        Dim equivalent As Boolean = True
        ' Tolerance in millimetres, since it is compared with converted values. For a model in
        ' metres, X values of 0 and 5000 become 0 and 5,000,000 mm and still match, while 0 and
        ' 12000 give 12,000,000 mm and fail. A difference exactly equal to the tolerance counts as
        ' equivalent because the test is strictly greater-than.
        Dim tolerance As Integer = 10000000

        ' Without reference geometry there is no unit to convert from, so the points are treated
        ' as equivalent without being compared.
        If model.ReferenceGeometry3D Is Nothing Then
            Return True
        End If

        modelUnit = model.ReferenceGeometry3D.LengthUnit

        If Belritro.Simplebim.Developer.Core.Application.UnitUtility.CanConvertMeasureValue(modelUnit, New LengthUnit(DimensionalUnitName.Millimetre)) Then
            Dim firstValue As Double = Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(firstX, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
            secondValue = Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(secondX, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
            If System.Math.Abs(firstValue - secondValue) > tolerance Then
                equivalent = False
            End If
        End If

        ' Each axis repeats the convertibility check and conversion independently. The equivalent
        ' flag only ever moves from True to False, so a later matching axis cannot undo an earlier
        ' failure.
        If Belritro.Simplebim.Developer.Core.Application.UnitUtility.CanConvertMeasureValue(modelUnit, New LengthUnit(DimensionalUnitName.Millimetre)) Then
            Dim firstValue As Double = Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(firstY, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
            secondValue = Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(secondY, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
            If System.Math.Abs(firstValue - secondValue) > tolerance Then
                equivalent = False
            End If
        End If

        If Belritro.Simplebim.Developer.Core.Application.UnitUtility.CanConvertMeasureValue(modelUnit, New LengthUnit(DimensionalUnitName.Millimetre)) Then
            Dim firstValue As Double = Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(firstZ, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
            secondValue = Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(secondZ, modelUnit, New LengthUnit(DimensionalUnitName.Millimetre))
            If AbsoluteValue(firstValue - secondValue) > tolerance Then
                equivalent = False
            End If
        End If

        ' The result is True only if no convertible axis exceeded the tolerance.
        Return equivalent

    End Function

#End Region

#End Region

End Class
End Namespace
