' Fills a caller-supplied dictionary with a fixed list of IFC class names, mapping every one of
' them to the single TableType value the caller passes in. The class exposes a Shared Friend
' method and a private constructor, so callers use it without creating an instance. The caller
' owns the dictionary and chooses the target table; this code only adds keys to it. Entries go in
' through Dictionary.Add, so the dictionary must not already hold any of these names, and the
' method can succeed at most once per dictionary.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4
    Partial Public Class Ifc2x3Merge

        ''' <summary>
        ''' Private, so code outside the class cannot create an instance; the method below is Shared
        ''' and needs none.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Each name is written to className and then passed to Add with the same addTo value, so
        ''' every key added here leads to the same table. Add throws ArgumentException on a key that
        ''' is already present. Nothing is rolled back, so the names added before the failing one
        ''' stay in the dictionary. For example, a second call on the same dictionary fails at the
        ''' first name and adds nothing new. A Nothing dictionary fails at the first Add with a
        ''' NullReferenceException. Matching follows the dictionary's own comparer; with the default
        ''' comparer, "ifcwall" would not find the "IfcWall" entry.
        ''' </summary>
        Friend Shared Sub AddElementClassNames(linkWithClassName As Dictionary(Of String, TableType), addTo As TableType)
            ' A single variable is reused for every entry, so each assignment must stay directly
            ' before its Add. If one assignment is removed, the previous name is added a second
            ' time and Add throws.
            Dim className As String
            ' The order of the pairs does not change the lookups that result. It only decides
            ' which names are already in the dictionary when a duplicate key stops the method.
            className = "IfcActuator"
            linkWithClassName.Add(className, addTo)
            className = "IfcAirTerminal"
            linkWithClassName.Add(className, addTo)
            className = "IfcAirToAirHeatRecovery"
            linkWithClassName.Add(className, addTo)
            className = "IfcAlarm"
            linkWithClassName.Add(className, addTo)
            className = "IfcAnnotation"
            linkWithClassName.Add(className, addTo)
            className = "IfcAudioVisualAppliance"
            linkWithClassName.Add(className, addTo)
            className = "IfcBeam"
            linkWithClassName.Add(className, addTo)
            className = "IfcBoiler"
            linkWithClassName.Add(className, addTo)
            className = "IfcBuildingElementProxy"
            linkWithClassName.Add(className, addTo)
            className = "IfcBurner"
            linkWithClassName.Add(className, addTo)
            className = "IfcCableCarrierFitting"
            linkWithClassName.Add(className, addTo)
            className = "IfcCableCarrierSegment"
            linkWithClassName.Add(className, addTo)
            className = "IfcCableFitting"
            linkWithClassName.Add(className, addTo)
            className = "IfcCableSegment"
            linkWithClassName.Add(className, addTo)
            className = "IfcChiller"
            linkWithClassName.Add(className, addTo)
            className = "IfcCoil"
            linkWithClassName.Add(className, addTo)
            className = "IfcColumn"
            linkWithClassName.Add(className, addTo)
            className = "IfcCommunicationsAppliance"
            linkWithClassName.Add(className, addTo)
            className = "IfcCompressor"
            linkWithClassName.Add(className, addTo)
            className = "IfcCondenser"
            linkWithClassName.Add(className, addTo)
            className = "IfcController"
            linkWithClassName.Add(className, addTo)
            className = "IfcCooledBeam"
            linkWithClassName.Add(className, addTo)
            className = "IfcCoolingTower"
            linkWithClassName.Add(className, addTo)
            className = "IfcCovering"
            linkWithClassName.Add(className, addTo)
            className = "IfcCurtainWall"
            linkWithClassName.Add(className, addTo)
            className = "IfcDamper"
            linkWithClassName.Add(className, addTo)
            ' IfcDistributionBoard and IfcElectricDistributionBoard are separate keys that map to
            ' the same table. A name only matches if it is spelled exactly as written here, since
            ' there is no normalisation before Add.
            className = "IfcDistributionBoard"
            linkWithClassName.Add(className, addTo)
            className = "IfcDistributionCircuit"
            linkWithClassName.Add(className, addTo)
            className = "IfcDoor"
            linkWithClassName.Add(className, addTo)
            className = "IfcDuctFitting"
            linkWithClassName.Add(className, addTo)
            className = "IfcDuctSegment"
            linkWithClassName.Add(className, addTo)
            className = "IfcDuctSilencer"
            linkWithClassName.Add(className, addTo)
            className = "IfcElectricAppliance"
            linkWithClassName.Add(className, addTo)
            className = "IfcElectricDistributionBoard"
            linkWithClassName.Add(className, addTo)
            className = "IfcElectricFlowStorageDevice"
            linkWithClassName.Add(className, addTo)
            className = "IfcElectricFurnace"
            linkWithClassName.Add(className, addTo)
            className = "IfcElectricMotor"
            linkWithClassName.Add(className, addTo)
            className = "IfcElectricGenerator"
            linkWithClassName.Add(className, addTo)
            className = "IfcEnergyConversionDevice"
            linkWithClassName.Add(className, addTo)
            className = "IfcEvaporativeCooler"
            linkWithClassName.Add(className, addTo)
            className = "IfcEvaporator"
            linkWithClassName.Add(className, addTo)
            className = "IfcFan"
            linkWithClassName.Add(className, addTo)
            className = "IfcFilter"
            linkWithClassName.Add(className, addTo)
            className = "IfcFireSuppressionTerminal"
            linkWithClassName.Add(className, addTo)
            className = "IfcFooting"
            linkWithClassName.Add(className, addTo)
            className = "IfcFurnishingElement"
            linkWithClassName.Add(className, addTo)
            className = "IfcFurniture"
            linkWithClassName.Add(className, addTo)
            className = "IfcGeographicElement"
            linkWithClassName.Add(className, addTo)
            className = "IfcHeatExchanger"
            linkWithClassName.Add(className, addTo)
            className = "IfcHumidifier"
            linkWithClassName.Add(className, addTo)
            className = "IfcJunctionBox"
            linkWithClassName.Add(className, addTo)
            className = "IfcLamp"
            linkWithClassName.Add(className, addTo)
            className = "IfcLightFixture"
            linkWithClassName.Add(className, addTo)
            className = "IfcMechanicalFastener"
            linkWithClassName.Add(className, addTo)
            className = "IfcMedicalDevice"
            linkWithClassName.Add(className, addTo)
            className = "IfcMember"
            linkWithClassName.Add(className, addTo)
            className = "IfcMotorConnection"
            linkWithClassName.Add(className, addTo)
            className = "IfcOpeningElement"
            linkWithClassName.Add(className, addTo)
            className = "IfcOutlet"
            linkWithClassName.Add(className, addTo)
            className = "IfcPile"
            linkWithClassName.Add(className, addTo)
            className = "IfcPipeFitting"
            linkWithClassName.Add(className, addTo)
            className = "IfcPipeSegment"
            linkWithClassName.Add(className, addTo)
            className = "IfcPlate"
            linkWithClassName.Add(className, addTo)
            className = "IfcProtectiveDevice"
            linkWithClassName.Add(className, addTo)
            className = "IfcPump"
            linkWithClassName.Add(className, addTo)
            className = "IfcRailing"
            linkWithClassName.Add(className, addTo)
            className = "IfcRamp"
            linkWithClassName.Add(className, addTo)
            className = "IfcRampFlight"
            linkWithClassName.Add(className, addTo)
            ' IfcRail comes after IfcRampFlight, so the list is not strictly alphabetical. Before
            ' adding a name, search the whole method for it rather than relying on its sort
            ' position. A repeated name only shows up when Add throws at run time.
            className = "IfcRail"
            linkWithClassName.Add(className, addTo)
            className = "IfcReinforcedSoil"
            linkWithClassName.Add(className, addTo)
            className = "IfcRoof"
            linkWithClassName.Add(className, addTo)
            className = "IfcSanitaryTerminal"
            linkWithClassName.Add(className, addTo)
            className = "IfcSensor"
            linkWithClassName.Add(className, addTo)
            className = "IfcSlab"
            linkWithClassName.Add(className, addTo)
            className = "IfcStackTerminal"
            linkWithClassName.Add(className, addTo)
            className = "IfcStair"
            linkWithClassName.Add(className, addTo)
            className = "IfcStairFlight"
            linkWithClassName.Add(className, addTo)
            className = "IfcSwitchingDevice"
            linkWithClassName.Add(className, addTo)
            className = "IfcTank"
            linkWithClassName.Add(className, addTo)
            className = "IfcTransformer"
            linkWithClassName.Add(className, addTo)
            className = "IfcTubeBundle"
            linkWithClassName.Add(className, addTo)
            className = "IfcUnitaryEquipment"
            linkWithClassName.Add(className, addTo)
            className = "IfcValve"
            linkWithClassName.Add(className, addTo)
            className = "IfcVibrationIsolator"
            linkWithClassName.Add(className, addTo)
            className = "IfcWall"
            linkWithClassName.Add(className, addTo)
            className = "IfcWindow"
            linkWithClassName.Add(className, addTo)
            className = "IfcZone"
            linkWithClassName.Add(className, addTo)
            ' From here the names are no longer in alphabetical order, and more general names
            ' follow the specific ones. Because they share the same addTo value, a caller that
            ' looks up either a specific name or a broader one reaches the same table.
            className = "IfcProxy"
            linkWithClassName.Add(className, addTo)
            className = "IfcCivilElement"
            linkWithClassName.Add(className, addTo)
            ' IfcDistributionElement and the Flow and Distribution names that follow are general
            ' categories. They sit beside specific names such as IfcPump and IfcPipeSegment, which
            ' were added earlier, so lookups by either level of naming give the same result.
            className = "IfcDistributionElement"
            linkWithClassName.Add(className, addTo)
            ' IfcElement is itself a key here, so a lookup by this broad name succeeds and returns
            ' addTo just as the specific names do.
            className = "IfcElement"
            linkWithClassName.Add(className, addTo)
            className = "IfcDistributionControlElement"
            linkWithClassName.Add(className, addTo)
            className = "IfcDistributionFlowElement"
            linkWithClassName.Add(className, addTo)
            className = "IfcFlowTerminal"
            linkWithClassName.Add(className, addTo)
            className = "IfcFlowStorageDevice"
            linkWithClassName.Add(className, addTo)
            className = "IfcFlowController"
            linkWithClassName.Add(className, addTo)
            className = "IfcFlowFitting"
            linkWithClassName.Add(className, addTo)
            className = "IfcFlowSegment"
            linkWithClassName.Add(className, addTo)
            className = "IfcFlowMovingDevice"
            linkWithClassName.Add(className, addTo)
            className = "IfcFlowTreatmentDevice"
            linkWithClassName.Add(className, addTo)
            ' IfcFastener is a separate key from IfcMechanicalFastener, which was added earlier.
            ' Both resolve to addTo, so a lookup succeeds with either name.
            className = "IfcFastener"
            linkWithClassName.Add(className, addTo)
            className = "IfcDistributionChamberElement"
            linkWithClassName.Add(className, addTo)
            className = "IfcGeotechnicalElement"
            linkWithClassName.Add(className, addTo)
            className = "IfcTransportElement"
            linkWithClassName.Add(className, addTo)
            className = "IfcVoidingFeature"
            linkWithClassName.Add(className, addTo)
            ' This is the last name added. Any name appended after it must also be absent from the
            ' dictionary; otherwise Add throws after all the earlier names have already been
            ' registered.
            className = "IfcVirtualElement"
            linkWithClassName.Add(className, addTo)
        End Sub

    End Class
End Namespace
