' Translates an IFC2x3 element quantity, given as entity name, quantity set name and quantity
' name, into a display label for a fixed list of base quantities. One shared function does all the
' work. For the base quantity set, it builds a case-insensitive key from the entity and quantity
' names and looks it up in a Select Case table of Czech labels. Any other set, or any key the
' table does not hold, comes back as an identifier built from the three inputs. No state is kept
' between calls, so the result depends only on the arguments.
Namespace Simplebim.Developer.Core.Libraries.IFC2x3

Public Class ElementQuantities

    ''' <summary>
    ''' Private and empty, so the class cannot be instantiated from outside. Its only member is
    ''' shared and keeps no state.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gets the quantity description.
    ''' </summary>
    ''' <param name="entityName">Name of the entity.</param>
    ''' <param name="quantitySetName">Name of the quantity set.</param>
    ''' <param name="quantityName">Name of the quantity.</param>
    ''' <returns>System.String.</returns>
    Public Shared Function GetQuantityDescription(entityName As String, quantitySetName As String, quantityName As String) As String
        ' Only a set name equal to "qto_basequantities" in any casing goes through the lookup; any
        ' other set name gets the built identifier instead of a description. A null set name
        ' throws a NullReferenceException here, before either path
        ' is taken. A null entity or quantity name does not throw, because String.Format writes a
        ' null argument as an empty string.
        If (quantitySetName.ToLower = "qto_basequantities") Then
            ' Joins the entity and quantity names with an underscore and uppercases the result.
            ' Each Case literal is uppercased the same way, so matching ignores case on both
            ' sides. Example: entity "ifcwall" with quantity "grossvolume" gives
            ' "IFCWALL_GROSSVOLUME", which matches the first case. The first matching Case returns
            ' at once. A key that matches none leaves the Select and reaches the identifier at the
            ' end.
            Select Case String.Format("{0}_{1}", entityName, quantityName).ToUpper
                ' The wall literals mix capitalised names (GrossVolume) with camel-case ones
                ' (netVolume). The casing has no effect because both sides are uppercased.
                Case "IfcWall_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcWall_GrossSurfaceArea".ToUpper : Return "Plocha"
                Case "IfcWall_GrossSideArea".ToUpper : Return "Povrch"
                ' These four wall quantities return an empty string rather than a label. Because
                ' this counts as a match, the caller gets the empty string and not the identifier
                ' built on the last line.
                Case "IfcWall_length".ToUpper : Return ""
                Case "IfcWall_width".ToUpper : Return ""
                Case "IfcWall_height".ToUpper : Return ""
                Case "IfcWall_faceArea".ToUpper : Return ""
                Case "IfcWall_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcWall_netSideArea".ToUpper : Return "Plocha bez obkladu"
                Case "IfcWall_netSurfaceArea".ToUpper : Return "Plocha boku bez obkladu"
                Case "IfcWall_grossWeight".ToUpper : Return "Hrubá hmotnost"

                ' Slab keys add depth, width and perimeter to the area, volume and weight entries.
                ' A slab quantity not listed, such as a length, falls through to the identifier.
                Case "IfcSlab_GrossVolume".ToUpper : Return "Objem"
                Case "IfcSlab_GrossArea".ToUpper : Return "Plocha"
                Case "IfcSlab_perimeter".ToUpper : Return "Obvod"
                Case "IfcSlab_depth".ToUpper : Return "Hloubka"
                Case "IfcSlab_width".ToUpper : Return "Šířka"
                Case "IfcSlab_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcSlab_netArea".ToUpper : Return "Čistá plocha"
                Case "IfcSlab_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcSlab_grossWeight".ToUpper : Return "Hrubá hmotnost"

                ' Column keys use length, cross-section area and outer surface area instead of
                ' gross and net area pairs. The lowercase spelling in these literals still matches
                ' input such as "IfcColumn_Length".
                Case "IfcColumn_length".ToUpper : Return "Délka"
                Case "IfcColumn_crossSectionArea".ToUpper : Return "Průřezová plocha"
                Case "IfcColumn_outerSurfaceArea".ToUpper : Return "Povrch"
                Case "IfcColumn_grossVolume".ToUpper : Return "Objem"
                Case "IfcColumn_grossWeight".ToUpper : Return "Hrubá hmotnost"
                Case "IfcColumn_netWeight".ToUpper : Return "Hmotnost"

                ' Covering has the longest list. It adds height, length, perimeter, surface area,
                ' volume and width to the gross and net area, volume and weight entries.
                Case "IfcCovering_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcCovering_GrossArea".ToUpper : Return "Plocha"
                Case "IfcCovering_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcCovering_netArea".ToUpper : Return "Povrch"
                Case "IfcCovering_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcCovering_grossWeight".ToUpper : Return "Hrubá hmotnost"
                Case "IfcCovering_height".ToUpper : Return "Výška"
                Case "IfcCovering_length".ToUpper : Return "Délka"
                Case "IfcCovering_perimeter".ToUpper : Return "Obvod"
                Case "IfcCovering_surfaceArea".ToUpper : Return "Plocha boku obkladu"
                Case "IfcCovering_volume".ToUpper : Return "Objem"
                Case "IfcCovering_width".ToUpper : Return "Šířka"

                ' These keys pair IfcQuantity type names with their value names, so they are
                ' reached only when such a type name is passed as the entity name.
                ' "IfcQuantityArea_Area" yields an empty string, like the wall entries above.
                Case "IfcQuantityArea_Area".ToUpper : Return ""
                Case "IfcQuantityCount_Count".ToUpper : Return "Roh vc. zaoblení"
                Case "IfcQuantityLength_Length".ToUpper : Return "Délka"
                Case "IfcQuantityNumber_Number".ToUpper : Return "Číslo"
                Case "IfcQuantitySet_MethodOfMeasurement".ToUpper : Return "Metoda měření"
                Case "IfcQuantityVolume_Volume".ToUpper : Return "Objem"
                Case "IfcQuantityWeight_Weight".ToUpper : Return "Hmotnost"

                ' From here on, most groups repeat one pattern of six keys: gross and net volume,
                ' area and weight. Adding another entity of this kind means one such block with
                ' the new entity prefix.
                Case "IfcBuildingElementProxy_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcBuildingElementProxy_GrossArea".ToUpper : Return "Plocha"
                Case "IfcBuildingElementProxy_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcBuildingElementProxy_netArea".ToUpper : Return "Povrch"
                Case "IfcBuildingElementProxy_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcBuildingElementProxy_grossWeight".ToUpper : Return "Hrubá hmotnost"

                ' Beam follows the column pattern of length, cross-section and outer surface
                ' instead of the six-key area pattern.
                Case "IfcBeam_length".ToUpper : Return "Délka"
                Case "IfcBeam_crossSectionArea".ToUpper : Return "Průřezová plocha"
                Case "IfcBeam_outerSurfaceArea".ToUpper : Return "Povrch"
                Case "IfcBeam_grossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcBeam_grossWeight".ToUpper : Return "Hrubá hmotnost"
                Case "IfcBeam_netWeight".ToUpper : Return "Čistá hmotnost"

                Case "IfcBuildingElementPart_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcBuildingElementPart_GrossArea".ToUpper : Return "Plocha"
                Case "IfcBuildingElementPart_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcBuildingElementPart_netArea".ToUpper : Return "Povrch"
                Case "IfcBuildingElementPart_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcBuildingElementPart_grossWeight".ToUpper : Return "Hrubá hmotnost"

                ' Member uses the same six quantity names as column and beam. Only its gross
                ' volume label differs from the column entry.
                Case "IfcMember_length".ToUpper : Return "Délka"
                Case "IfcMember_crossSectionArea".ToUpper : Return "Průřezová plocha"
                Case "IfcMember_outerSurfaceArea".ToUpper : Return "Povrch"
                Case "IfcMember_grossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcMember_grossWeight".ToUpper : Return "Hrubá hmotnost"
                Case "IfcMember_netWeight".ToUpper : Return "Hmotnost"

                ' Door and window keys have no volume or weight entries. Input "ifcdoor_width"
                ' also matches "IfcDoor_Width" here.
                Case "IfcDoor_height".ToUpper : Return "Výška"
                Case "IfcDoor_Width".ToUpper : Return "Šířka"
                Case "IfcDoor_area".ToUpper : Return "Plocha"
                Case "IfcDoor_perimeter".ToUpper : Return "Obvod"

                Case "IfcWindow_height".ToUpper : Return "Výška"
                Case "IfcWindow_Width".ToUpper : Return "Šířka"
                Case "IfcWindow_area".ToUpper : Return "Plocha"
                Case "IfcWindow_perimeter".ToUpper : Return "Obvod"

                ' The railing literals are written entirely in lowercase. ToUpper turns them into
                ' the same keys as an input of "IfcRailing" with "LengthCurve", so the casing
                ' passed in does not matter.
                Case "ifcrailing_LengthCurve".ToUpper : Return "Délka"
                Case "ifcrailing_netweight".ToUpper : Return "Čistý objem"
                Case "ifcrailing_grossweight".ToUpper : Return "Hrubý objem"

                Case "IfcCurtainWall_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcCurtainWall_GrossArea".ToUpper : Return "Plocha"
                Case "IfcCurtainWall_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcCurtainWall_netArea".ToUpper : Return "Povrch"
                Case "IfcCurtainWall_netWeight".ToUpper : Return "Čistý objem"
                Case "IfcCurtainWall_grossWeight".ToUpper : Return "Hrubý objem"

                ' Plate, stair, ramp and the groups below all share the six-key pattern and its
                ' labels. An entity is matched only by its exact name text, so a name not listed
                ' gets no label.
                Case "IfcPlate_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcPlate_GrossArea".ToUpper : Return "Plocha"
                Case "IfcPlate_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcPlate_netArea".ToUpper : Return "Povrch"
                Case "IfcPlate_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcPlate_grossWeight".ToUpper : Return "Hrubá hmotnost"

                Case "IfcStair_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcStair_GrossArea".ToUpper : Return "Plocha"
                Case "IfcStair_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcStair_netArea".ToUpper : Return "Povrch"
                Case "IfcStair_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcStair_grossWeight".ToUpper : Return "Hrubá hmotnost"

                Case "IfcRamp_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcRamp_GrossArea".ToUpper : Return "Plocha"
                Case "IfcRamp_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcRamp_netArea".ToUpper : Return "Povrch"
                Case "IfcRamp_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcRamp_grossWeight".ToUpper : Return "Hrubá hmotnost"

                ' An entity name for a type not listed here gets no label, even if it is related
                ' to these flow entities, because the key is compared as text and not by type.
                Case "IfcFlowSegment_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcFlowSegment_GrossArea".ToUpper : Return "Plocha"
                Case "IfcFlowSegment_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcFlowSegment_netArea".ToUpper : Return "Povrch"
                Case "IfcFlowSegment_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcFlowSegment_grossWeight".ToUpper : Return "Hrubá hmotnost"

                Case "IfcFlowTerminal_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcFlowTerminal_GrossArea".ToUpper : Return "Plocha"
                Case "IfcFlowTerminal_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcFlowTerminal_netArea".ToUpper : Return "Povrch"
                Case "IfcFlowTerminal_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcFlowTerminal_grossWeight".ToUpper : Return "Hrubá hmotnost"

                Case "IfcFurnishingElement_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcFurnishingElement_GrossArea".ToUpper : Return "Plocha"
                Case "IfcFurnishingElement_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcFurnishingElement_netArea".ToUpper : Return "Povrch"
                Case "IfcFurnishingElement_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcFurnishingElement_grossWeight".ToUpper : Return "Hrubá hmotnost"

                Case "IfcRoof_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcRoof_GrossArea".ToUpper : Return "Plocha"
                Case "IfcRoof_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcRoof_netArea".ToUpper : Return "Povrch"
                Case "IfcRoof_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcRoof_grossWeight".ToUpper : Return "Hrubá hmotnost"

                ' Shading device is the last group. Any key that reaches the End Select has
                ' matched nothing, including a listed entity paired with an unlisted quantity.
                Case "IfcShadingDevice_GrossVolume".ToUpper : Return "Hrubý objem"
                Case "IfcShadingDevice_GrossArea".ToUpper : Return "Plocha"
                Case "IfcShadingDevice_netVolume".ToUpper : Return "Čistý objem"
                Case "IfcShadingDevice_netArea".ToUpper : Return "Povrch"
                Case "IfcShadingDevice_netWeight".ToUpper : Return "Hmotnost"
                Case "IfcShadingDevice_grossWeight".ToUpper : Return "Hrubá hmotnost"
            End Select
        End If
        ' Fallback for any other set name or an unmatched key. The format puts the entity first,
        ' then the set, then the quantity, and keeps the original casing. Example: entity
        ' "IfcWall", set "MySet" and quantity "Thickness" give "IfcWall_MySet_Thickness". With set
        ' "Qto_BaseQuantities" and the same quantity, the result is
        ' "IfcWall_Qto_BaseQuantities_Thickness".
        Return String.Format("{2}_{0}_{1}", quantitySetName, quantityName, entityName)
    End Function


End Class

End Namespace
