Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Classifications

Namespace Excel

    Partial Public Class ExcelEngine

        ''' <summary>
        ''' Maps one template classification name to a group category key, or to Nothing when the
        ''' name is not listed. It is Shared and reads no instance state. Select Case runs only the
        ''' first matching label, so a label repeated further down would never be reached. Check for
        ''' an existing entry before adding one.
        ''' </summary>
        Private Shared Function ClassifyElement(classification As String) As String
            ' Every Case label must be lower case with no spaces, or it can never match the
            ' normalized text. For example, " IfcDistributionCircuit : Domestic Hot Water "
            ' becomes "ifcdistributioncircuit:domestichotwater". Trim removes any whitespace at
            ' the ends, but Replace removes only ordinary spaces, so a tab or non-breaking space
            ' inside the name stays and the match fails. Passing Nothing throws here, because Trim
            ' is called on it.
            Select Case classification.Trim().ToLower().Replace(" ", "")
                ' A bare class name with no colon returns a category key directly, with no
                ' predefined value. A bare "IfcBuildingSystem", "IfcDistributionCircuit",
                ' "IfcDistributionSystem" or "IfcInventory" has no Case of its own and falls
                ' through to Nothing.
                Case "ifcasset"
                    ' Only the bare name is listed for this class: "IfcAsset : Spare" normalizes
                    ' to "ifcasset:spare", which matches no label and so returns Nothing.
                    ' IfcElectricalCircuit, IfcGroup, IfcSystem and IfcZone are bare-only in the
                    ' same way, so adding a value after any of these names loses the match.
                    Return "IFC:GROUPS:ASSET"
                ' The colon survives normalization because only spaces are removed, so
                ' "IfcBuildingSystem : Fenestration" and "ifcbuildingsystem:FENESTRATION" both
                ' reach this label. Any other separator, such as "IfcBuildingSystem.Fenestration"
                ' or "IfcBuildingSystem - Fenestration", keeps its dot or hyphen, matches nothing
                ' and returns Nothing.
                Case "ifcbuildingsystem:fenestration"
                    ' For "type:value" names, the category and predefined value are passed
                    ' separately in upper case. The value is the template word with its spaces
                    ' already removed.
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:BUILDINGSYSTEM", "FENESTRATION")
                ' Each of the seven building-system labels passes its own copy of the category
                ' literal, so changing that key means editing all seven. One copy left unchanged
                ' would split building systems across two categories.
                Case "ifcbuildingsystem:foundation"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:BUILDINGSYSTEM", "FOUNDATION")
                ' In this block, generic is the only word whose predefined value is not simply the
                ' template word in upper case. The other six map word for word, so "Outer Shell"
                ' becomes "outershell" and is passed as OUTERSHELL.
                Case "ifcbuildingsystem:generic"
                    ' The template word "generic" is passed as NOTDEFINED, not GENERIC. The same
                    ' rule holds for circuits, systems and inventories below.
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:BUILDINGSYSTEM", "NOTDEFINED")
                ' A template word split by spaces still matches, so "Load Bearing" becomes
                ' "loadbearing" and is passed as LOADBEARING. A hyphenated "Load-Bearing" keeps
                ' its hyphen after normalization and returns Nothing.
                Case "ifcbuildingsystem:loadbearing"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:BUILDINGSYSTEM", "LOADBEARING")
                Case "ifcbuildingsystem:outershell"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:BUILDINGSYSTEM", "OUTERSHELL")
                Case "ifcbuildingsystem:shading"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:BUILDINGSYSTEM", "SHADING")
                Case "ifcbuildingsystem:transport"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:BUILDINGSYSTEM", "TRANSPORT")
                ' The 43 circuit labels below all pass the same category and differ only in the
                ' predefined value. Apart from generic, each value is the template word with its
                ' spaces removed and put in upper case, so "Chilled Water" gives CHILLEDWATER.
                Case "ifcdistributioncircuit:airconditioning"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "AIRCONDITIONING")
                Case "ifcdistributioncircuit:audiovisual"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "AUDIOVISUAL")
                Case "ifcdistributioncircuit:chemical"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CHEMICAL")
                Case "ifcdistributioncircuit:chilledwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CHILLEDWATER")
                Case "ifcdistributioncircuit:communication"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "COMMUNICATION")
                Case "ifcdistributioncircuit:compressedair"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "COMPRESSEDAIR")
                Case "ifcdistributioncircuit:condenserwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CONDENSERWATER")
                Case "ifcdistributioncircuit:control"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CONTROL")
                Case "ifcdistributioncircuit:conveying"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CONVEYING")
                Case "ifcdistributioncircuit:data"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DATA")
                Case "ifcdistributioncircuit:disposal"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DISPOSAL")
                Case "ifcdistributioncircuit:domesticcoldwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DOMESTICCOLDWATER")
                Case "ifcdistributioncircuit:domestichotwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DOMESTICHOTWATER")
                Case "ifcdistributioncircuit:drainage"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DRAINAGE")
                Case "ifcdistributioncircuit:earthing"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "EARTHING")
                Case "ifcdistributioncircuit:electrical"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "ELECTRICAL")
                Case "ifcdistributioncircuit:electroacoustic"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "ELECTROACOUSTIC")
                Case "ifcdistributioncircuit:exhaust"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "EXHAUST")
                Case "ifcdistributioncircuit:fireprotection"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "FIREPROTECTION")
                Case "ifcdistributioncircuit:fuel"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "FUEL")
                Case "ifcdistributioncircuit:gas"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "GAS")
                Case "ifcdistributioncircuit:generic"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "NOTDEFINED")
                Case "ifcdistributioncircuit:hazardous"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "HAZARDOUS")
                Case "ifcdistributioncircuit:heating"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "HEATING")
                Case "ifcdistributioncircuit:lighting"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "LIGHTING")
                Case "ifcdistributioncircuit:lightningprotection"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "LIGHTNINGPROTECTION")
                Case "ifcdistributioncircuit:municipalsolidwaste"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "MUNICIPALSOLIDWASTE")
                Case "ifcdistributioncircuit:oil"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "OIL")
                Case "ifcdistributioncircuit:operational"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "OPERATIONAL")
                Case "ifcdistributioncircuit:powergeneration"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "POWERGENERATION")
                Case "ifcdistributioncircuit:rainwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "RAINWATER")
                Case "ifcdistributioncircuit:refrigeration"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "REFRIGERATION")
                Case "ifcdistributioncircuit:security"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "SECURITY")
                Case "ifcdistributioncircuit:sewage"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "SEWAGE")
                Case "ifcdistributioncircuit:signal"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "SIGNAL")
                Case "ifcdistributioncircuit:stormwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "STORMWATER")
                Case "ifcdistributioncircuit:telephone"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "TELEPHONE")
                ' Short codes match only as written. "TV" or "T V" normalizes to "tv" and reaches
                ' this label, but "Television" does not, because no label here maps a synonym.
                Case "ifcdistributioncircuit:tv"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "TV")
                Case "ifcdistributioncircuit:vacuum"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "VACUUM")
                Case "ifcdistributioncircuit:wastewater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "WASTEWATER")
                Case "ifcdistributioncircuit:watersupply"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "WATERSUPPLY")
                ' Vent and ventilation follow watersupply rather than sitting in alphabetical
                ' order, here and in the system list. The order has no effect, because each label
                ' is compared as a whole string: "vent" matches only an exact "vent", never the
                ' longer "ventilation".
                Case "ifcdistributioncircuit:vent"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "VENT")
                Case "ifcdistributioncircuit:ventilation"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "VENTILATION")
                ' The IfcDistributionSystem names resolve to the same DISTRIBUTIONCIRCUIT keys as
                ' the IfcDistributionCircuit names above, value for value. Adding or renaming a
                ' predefined value in one list needs the matching change in the other, or the two
                ' spellings will give different results.
                Case "ifcdistributionsystem:airconditioning"
                    ' The system spelling still yields the DISTRIBUTIONCIRCUIT category. From the
                    ' returned key alone, a caller therefore cannot tell whether the cell named a
                    ' circuit or a system.
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "AIRCONDITIONING")
                Case "ifcdistributionsystem:audiovisual"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "AUDIOVISUAL")
                Case "ifcdistributionsystem:chemical"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CHEMICAL")
                Case "ifcdistributionsystem:chilledwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CHILLEDWATER")
                Case "ifcdistributionsystem:communication"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "COMMUNICATION")
                Case "ifcdistributionsystem:compressedair"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "COMPRESSEDAIR")
                Case "ifcdistributionsystem:condenserwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CONDENSERWATER")
                Case "ifcdistributionsystem:control"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CONTROL")
                Case "ifcdistributionsystem:conveying"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "CONVEYING")
                Case "ifcdistributionsystem:data"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DATA")
                Case "ifcdistributionsystem:disposal"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DISPOSAL")
                Case "ifcdistributionsystem:domesticcoldwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DOMESTICCOLDWATER")
                Case "ifcdistributionsystem:domestichotwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DOMESTICHOTWATER")
                Case "ifcdistributionsystem:drainage"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "DRAINAGE")
                Case "ifcdistributionsystem:earthing"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "EARTHING")
                Case "ifcdistributionsystem:electrical"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "ELECTRICAL")
                Case "ifcdistributionsystem:electroacoustic"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "ELECTROACOUSTIC")
                Case "ifcdistributionsystem:exhaust"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "EXHAUST")
                Case "ifcdistributionsystem:fireprotection"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "FIREPROTECTION")
                Case "ifcdistributionsystem:fuel"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "FUEL")
                Case "ifcdistributionsystem:gas"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "GAS")
                ' As in the circuit list, "IfcDistributionSystem : Generic" normalizes to
                ' "ifcdistributionsystem:generic" and is passed as NOTDEFINED. It gives exactly
                ' the key that "IfcDistributionCircuit : Generic" gives.
                Case "ifcdistributionsystem:generic"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "NOTDEFINED")
                Case "ifcdistributionsystem:hazardous"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "HAZARDOUS")
                Case "ifcdistributionsystem:heating"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "HEATING")
                Case "ifcdistributionsystem:lighting"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "LIGHTING")
                Case "ifcdistributionsystem:lightningprotection"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "LIGHTNINGPROTECTION")
                Case "ifcdistributionsystem:municipalsolidwaste"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "MUNICIPALSOLIDWASTE")
                Case "ifcdistributionsystem:oil"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "OIL")
                Case "ifcdistributionsystem:operational"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "OPERATIONAL")
                Case "ifcdistributionsystem:powergeneration"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "POWERGENERATION")
                Case "ifcdistributionsystem:rainwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "RAINWATER")
                Case "ifcdistributionsystem:refrigeration"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "REFRIGERATION")
                Case "ifcdistributionsystem:security"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "SECURITY")
                Case "ifcdistributionsystem:sewage"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "SEWAGE")
                Case "ifcdistributionsystem:signal"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "SIGNAL")
                Case "ifcdistributionsystem:stormwater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "STORMWATER")
                Case "ifcdistributionsystem:telephone"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "TELEPHONE")
                Case "ifcdistributionsystem:tv"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "TV")
                Case "ifcdistributionsystem:vacuum"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "VACUUM")
                Case "ifcdistributionsystem:wastewater"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "WASTEWATER")
                Case "ifcdistributionsystem:watersupply"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "WATERSUPPLY")
                Case "ifcdistributionsystem:vent"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "VENT")
                Case "ifcdistributionsystem:ventilation"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:DISTRIBUTIONCIRCUIT", "VENTILATION")
                ' This key is returned as a literal, with an IFC2X3 prefix, and is not built
                ' through GetGroupCategoryPredefinedKey like the other predefined entries.
                Case "ifcelectricalcircuit"
                    ' Like the other bare-only names, "IfcElectricalCircuit : Lighting" normalizes
                    ' to "ifcelectricalcircuit:lighting". That matches no label and returns
                    ' Nothing, even though lighting is listed under the distribution classes.
                    Return "IFC2X3:GROUPS:ELECTRICALCIRCUIT"
                ' The label must equal the whole normalized name. "Ifc Group" normalizes to
                ' "ifcgroup" and matches, while "IfcGroups" keeps its extra letter and returns
                ' Nothing.
                Case "ifcgroup"
                    Return "IFC:GROUPS:GROUP"
                ' The inventory predefined values carry an INVENTORY suffix that the template word
                ' lacks. So "IfcInventory:Asset" is passed as ASSETINVENTORY, not ASSET, and a new
                ' inventory entry must add the suffix too.
                Case "ifcinventory:asset"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:INVENTORY", "ASSETINVENTORY")
                Case "ifcinventory:furniture"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:INVENTORY", "FURNITUREINVENTORY")
                ' Generic is the one inventory value without the INVENTORY suffix. It is passed as
                ' plain NOTDEFINED, following the generic rule of the other blocks rather than the
                ' suffix rule.
                Case "ifcinventory:generic"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:INVENTORY", "NOTDEFINED")
                ' The template word must be the bare "Space". "IfcInventory : Space Inventory"
                ' normalizes to "ifcinventory:spaceinventory", which is not listed and returns
                ' Nothing.
                Case "ifcinventory:space"
                    Return GetGroupCategoryPredefinedKey("IFC:GROUPS:INVENTORY", "SPACEINVENTORY")
                ' Heating is listed only under the distribution classes. "IfcSystem : Heating"
                ' normalizes to "ifcsystem:heating", matches no label and returns Nothing rather
                ' than this SYSTEM key.
                Case "ifcsystem"
                    Return "IFC:GROUPS:SYSTEM"
                ' Only the input was lowered, so every returned key keeps its upper-case form
                ' whatever case the cell used. For example, "IFCZONE", "IfcZone" and "ifczone" all
                ' give "IFC:GROUPS:ZONE".
                Case "ifczone"
                    Return "IFC:GROUPS:ZONE"
                ' Any name not listed, including an empty or all-space cell, yields Nothing rather
                ' than an error. Callers must check for Nothing before using the key.
                Case Else
                    ' Every literal key above is a non-empty string, so along the literal branches
                    ' Nothing can only mean that no label matched.
                    Return Nothing
            End Select
        End Function

    End Class

End Namespace
