' Builds a classification tree called "Model Hierarchy" in a model's cube and attaches its nodes
' to the model's IFC4 entity tables. A single shared method does this in three phases. First it
' creates a root classification. Next it creates child nodes through AddPrimaryClassification,
' each with a code string and a display name. Finally it adds each node to the Classifications
' collection of one or more tables, looked up by name in model.Tables. Each node must exist before
' it is attached, and the Building Service node must be declared before the nodes parented to it.
' When the caller asks for it, the IFC2x3 hierarchy is merged in only after every IFC4 attachment
' is done.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Classifications

    ''' <summary>
    ''' The model supplies both the cube that holds the classification tree and the named tables
    ''' that receive its nodes. The mergeIfc2x3Classification flag only decides whether the final
    ''' merge step runs; every step before it is identical either way. Calling this twice on the
    ''' same model repeats every Add call, and the outcome of that depends on the cube's and tables'
    ''' collections.
    ''' </summary>
    Public Shared Sub AddModelHierarchyClassification(model As Model, mergeIfc2x3Classification As Boolean)

        ' The cube is kept in a local so every AddPrimaryClassification call below passes the same
        ' instance. The model.Cube read just below is that same object, so the root and all its
        ' children land in one cube.
        Dim cube As Cube = model.Cube

        ' The root is keyed by GetModelHierarchyRootKey, labelled "IFC Model" and "Model
        ' Hierarchy", and tagged with the identification source that
        ' DC.Identities.GetBsiIdentificationSource returns for this cube. Every node created below
        ' descends from it, either directly or through the Building Service node.
        Dim ifcClassification = model.Cube.Classifications.Add(GetModelHierarchyRootKey(), "IFC Model", "Model Hierarchy", DC.Identities.GetBsiIdentificationSource(model.Cube), True)

        ' Each call takes the cube, a code string, a display name and a parent node, and returns
        ' the new node. That node is held in a local until the attachment phase further down. Code
        ' strings are passed verbatim: dotted paths, hyphenated ranges, alternatives split by a
        ' backslash and optional parts in parentheses are neither parsed nor checked here.
        Dim doorClassification = AddPrimaryClassification(cube, "Door", "Door", ifcClassification)
        Dim bathroomFurnitureClassification = AddPrimaryClassification(cube, "71.40.20.20.20", "Bathroom Furniture", ifcClassification)
        Dim bathroomFittingClassification = AddPrimaryClassification(cube, "71.10.30.40.10", "Bathroom Fitting", ifcClassification)
        Dim bathroomAccessoryClassification = AddPrimaryClassification(cube, "7.9.2010", "Bathroom Accessory", ifcClassification)
        Dim bathClassification = AddPrimaryClassification(cube, "61.25.20.20.20", "Bath", ifcClassification)
        Dim sanitaryTerminalClassification = AddPrimaryClassification(cube, "21.1.10", "Sanitary Terminal", ifcClassification)
        ' The code here holds two alternatives joined by a backslash. The display name pairs the
        ' two items with a slash, and both strings are stored exactly as written.
        Dim chimneyClassification = AddPrimaryClassification(cube, "22.20.30 \ 22.20.60", "Chimney / Exhaust Duct", ifcClassification)
        Dim curtainWallClassification = AddPrimaryClassification(cube, "23.30.10.70", "Curtain Wall", ifcClassification)
        Dim platformCrossingClassification = AddPrimaryClassification(cube, "25.30.90.60", "Platform Crossing", ifcClassification)
        Dim fireEquipmentFurnitureClassification = AddPrimaryClassification(cube, "7.13.21.30", "Fire Equipment Furniture", ifcClassification)
        Dim insulationClassification = AddPrimaryClassification(cube, "27.20.10.40", "Thermal Insulation", ifcClassification)
        Dim buildingEnvelopeClassification = AddPrimaryClassification(cube, "29.30.30.20.20", "Building Envelope", ifcClassification)
        Dim furnitureClassification = AddPrimaryClassification(cube, "41.14.10", "Furniture", ifcClassification)
        Dim plantingClassification = AddPrimaryClassification(cube, "31.15.20-31.15.30-31.20.90", "Planting", ifcClassification)
        Dim drainageSystemClassification = AddPrimaryClassification(cube, "32.30.40.20", "Drainage System", ifcClassification)
        Dim siteFreightMovementAreaClassification = AddPrimaryClassification(cube, "34.10.30.40", "Site Freight Movement Area", ifcClassification)
        Dim roadClassification = AddPrimaryClassification(cube, "34.10.30", "Road", ifcClassification)
        Dim trackSiteClassification = AddPrimaryClassification(cube, "34.70.30.40", "Track Site", ifcClassification)
        Dim roadwayClassification = AddPrimaryClassification(cube, "34.70.40", "Roadway", ifcClassification)
        Dim parkingLotClassification = AddPrimaryClassification(cube, "34.70.50", "Parking Lot", ifcClassification)
        Dim fieldClassification = AddPrimaryClassification(cube, "34.91.85.2.2", "Field", ifcClassification)
        Dim railwayCarrierClassification = AddPrimaryClassification(cube, "43.40.20.20.50", "Railway Carrier", ifcClassification)
        Dim plateClassification = AddPrimaryClassification(cube, "43.20.20.20-43.20.20.30", "Plate", ifcClassification)
        ' The code string for Shell carries the word Shell after its range. Like every other code,
        ' it is handed over as given, with no trimming.
        Dim shellClassification = AddPrimaryClassification(cube, "23.50.20 - 23.50.40 Shell", "Shell", ifcClassification)
        Dim beamClassification = AddPrimaryClassification(cube, "23.50.10", "Beam", ifcClassification)
        Dim columnClassification = AddPrimaryClassification(cube, "23.50.10", "Column", ifcClassification)
        Dim structuralMemberClassification = AddPrimaryClassification(cube, "23.35.10.20 - 23.35.10.40", "Structural Member", ifcClassification)
        Dim danglingSupplyComponentClassification = AddPrimaryClassification(cube, "23.40.10", "Dangling Supply Component", ifcClassification)
        Dim electricalFlowStorageDeviceClassification = AddPrimaryClassification(cube, "23.40.10.10", "Electrical Flow Storage Device", ifcClassification)
        Dim lampClassification = AddPrimaryClassification(cube, "23.40.10.10", "Lamp", ifcClassification)
        Dim electricalFlowTreatmentDeviceClassification = AddPrimaryClassification(cube, "23.40.10.10", "Electrical Flow Treatment Device", ifcClassification)
        ' Building Service hangs directly off the root and is the parent for the service nodes
        ' that follow. It therefore has to be declared before any of them, since a local cannot be
        ' referred to ahead of its declaration.
        Dim buildingServiceClassification = AddPrimaryClassification(cube, "23", "Building Service", ifcClassification)

        ' From here until the Space node, the parent is Building Service rather than the root,
        ' which gives these nodes a second tier. For example, Duct Fitting sits under Building
        ' Service, which in turn sits under the root.
        Dim airTerminalClassification = AddPrimaryClassification(cube, "23.20.10(.10)", "Air Terminal", buildingServiceClassification)
        Dim fireSuppressionTerminalClassification = AddPrimaryClassification(cube, "23.20(.10.1)", "Fire Suppression Terminal", buildingServiceClassification)

        Dim audioVisualApplianceClassification = AddPrimaryClassification(cube, "23.70.10(.10)", "Audio-Visual Appliance", buildingServiceClassification)
        Dim controllerClassification = AddPrimaryClassification(cube, "23.70.10(.10)", "Controller", buildingServiceClassification)
        Dim distributionChamberElementClassification = AddPrimaryClassification(cube, "23.40.40(.10)", "Distribution Chamber Element", buildingServiceClassification)

        Dim ductSegmentClassification = AddPrimaryClassification(cube, "23.20.30(.10)", "Duct Segment", buildingServiceClassification)
        Dim ductFittingClassification = AddPrimaryClassification(cube, "23.20.30(.20)", "Duct Fitting", buildingServiceClassification)
        Dim ductSilencerClassification = AddPrimaryClassification(cube, "23.20.30(.30)", "Duct Silencer", buildingServiceClassification)

        Dim electricDistributionBoardClassification = AddPrimaryClassification(cube, "23.40.40(.10)", "Electric Distribution Board", buildingServiceClassification)
        Dim switchingDeviceClassification = AddPrimaryClassification(cube, "23.40(.20)", "Switching Device", buildingServiceClassification)
        Dim junctionBoxClassification = AddPrimaryClassification(cube, "23.40(.30)", "Junction Box", buildingServiceClassification)
        Dim protectiveDeviceClassification = AddPrimaryClassification(cube, "23.40(.40)", "Protective Device", buildingServiceClassification)
        Dim motorControlCenterClassification = AddPrimaryClassification(cube, "23.40(.50)", "Motor Control Center", buildingServiceClassification)
        Dim protectiveDeviceTripUnitClassification = AddPrimaryClassification(cube, "23.40(.60)", "Protective Device Trip Unit", buildingServiceClassification)

        Dim cableCarrierSegmentClassification = AddPrimaryClassification(cube, "23.40.90(.10)", "Cable Carrier Segment", buildingServiceClassification)
        Dim cableCarrierFittingClassification = AddPrimaryClassification(cube, "23.40.90(.10.10)", "Cable Carrier Fitting", buildingServiceClassification)

        Dim cableSegmentClassification = AddPrimaryClassification(cube, "23.40.90(.20)", "Cable Segment", buildingServiceClassification)

        Dim outletClassification = AddPrimaryClassification(cube, "23.40(.70)(.10)", "Outlet", buildingServiceClassification)

        ' Sensor and Alarm pass one identical code string, including its literal .X part. Each
        ' still gets its own local and its own pair of tables below.
        Dim sensorClassification = AddPrimaryClassification(cube, "23.80.10(.10.X)", "Sensor", buildingServiceClassification)
        Dim alarmClassification = AddPrimaryClassification(cube, "23.80.10(.10.X)", "Alarm", buildingServiceClassification)

        Dim pipeSegmentClassification = AddPrimaryClassification(cube, "23.30.40(.10)", "Pipe Segment", buildingServiceClassification)
        Dim pipeFittingClassification = AddPrimaryClassification(cube, "23.30.40(.40)", "Pipe Fitting", buildingServiceClassification)

        ' Parenting returns to the root from here on. The Space node is held as roomClassification
        ' and is later attached to the Space tables and to Standard Case 3.
        Dim roomClassification = AddPrimaryClassification(cube, "13.20.10", "Space", ifcClassification)
        Dim railwayClassification = AddPrimaryClassification(cube, "43.40", "Railway", ifcClassification)
        Dim boundaryConditionClassification = AddPrimaryClassification(cube, "17.30.20.70.10.30", "Boundary Condition", ifcClassification)
        Dim curtainWallSystemClassification = AddPrimaryClassification(cube, "23.30.10.70", "Curtain Wall System", ifcClassification)
        Dim furnishingElementClassification = AddPrimaryClassification(cube, "41", "Furnishing Element", ifcClassification)
        Dim passageClassification = AddPrimaryClassification(cube, "23.10.30(.10)", "Passage", ifcClassification)

        ' Railway Part, Railway Surface and Railway Subgrade share code 43.40.10 but keep separate
        ' locals. As a result, each of those tables gets the node created for its own name.
        Dim railwayPartClassification = AddPrimaryClassification(cube, "43.40.10", "Railway Part", ifcClassification)
        Dim railwaySurfaceClassification = AddPrimaryClassification(cube, "43.40.10", "Railway Surface", ifcClassification)
        Dim railwaySubgradeClassification = AddPrimaryClassification(cube, "43.40.10", "Railway Subgrade", ifcClassification)

        Dim tendonConduitClassification = AddPrimaryClassification(cube, "27.47.10.2", "Tendon Conduit", ifcClassification)
        Dim tendonAnchorClassification = AddPrimaryClassification(cube, "27.47.10.1", "Tendon Anchor", ifcClassification)

        ' The system-level nodes in this group are attached to geometry and system tables near the
        ' end, not to the element tables that use the Plate, Shell and Beam nodes.
        Dim plateSystemClassification = AddPrimaryClassification(cube, "43.20.20.20.50", "Plate System", ifcClassification)
        Dim shellSystemClassification = AddPrimaryClassification(cube, "43.30.40.40", "Shell System", ifcClassification)
        Dim beamSystemClassification = AddPrimaryClassification(cube, "43.20.10.10 - 43.20.20.60", "Beam System", ifcClassification)
        Dim closedShellClassification = AddPrimaryClassification(cube, "43.30.40.40", "Closed Shell", ifcClassification)

        ' Some system nodes here reuse codes already given to element nodes. For example,
        ' Distribution Chamber Element System and Distribution Chamber Element both pass
        ' 23.40.40(.10), yet the system node hangs off the root while the element node sits under
        ' Building Service.
        Dim distributionChamberElementSystemClassification = AddPrimaryClassification(cube, "23.40.40(.10)", "Distribution Chamber Element System", ifcClassification)
        Dim ventilationSystemClassification = AddPrimaryClassification(cube, "23.20(.20)", "Ventilation System", ifcClassification)
        Dim audioVisualSystemClassification = AddPrimaryClassification(cube, "23.70.10(.10)", "Audio-Visual System", ifcClassification)

        ' In the attachment phase, each table is fetched by its display name and the node is added
        ' to that table's Classifications collection. A name must match a table the model knows
        ' exactly as written, and how a name with no match is handled is left to model.Tables. An
        ' element table and its Type, Style or Standard Case tables usually take the same node, so
        ' occurrences and their types are classified alike.
        model.Tables("Door").Classifications.Add(doorClassification)
        model.Tables("Door Type").Classifications.Add(doorClassification)
        model.Tables("Door Style").Classifications.Add(doorClassification)
        model.Tables("Door Panel Type").Classifications.Add(doorClassification)
        model.Tables("Door Lining Type").Classifications.Add(doorClassification)
        model.Tables("Door Standard Case").Classifications.Add(doorClassification)

        model.Tables("Bath").Classifications.Add(bathClassification)
        model.Tables("Bath Type").Classifications.Add(bathClassification)

        model.Tables("Fire Suppression Terminal").Classifications.Add(fireSuppressionTerminalClassification)

        model.Tables("Air Terminal").Classifications.Add(airTerminalClassification)
        model.Tables("Air Terminal Type").Classifications.Add(airTerminalClassification)
        model.Tables("Air Terminal Standard Case").Classifications.Add(airTerminalClassification)
        ' Air Terminal Box and Air Terminal Box Shape receive the Air Terminal node here and the
        ' Ventilation System node near the end. Each of these two tables therefore ends up with
        ' two classifications from this tree.
        model.Tables("Air Terminal Box").Classifications.Add(airTerminalClassification)
        model.Tables("Air Terminal Box Shape").Classifications.Add(airTerminalClassification)

        model.Tables("Distribution Chamber Element").Classifications.Add(distributionChamberElementClassification)
        model.Tables("Distribution Chamber Element Type").Classifications.Add(distributionChamberElementClassification)
        model.Tables("Distribution Chamber Element Part").Classifications.Add(distributionChamberElementClassification)

        model.Tables("Audio-Visual Appliance").Classifications.Add(audioVisualApplianceClassification)
        model.Tables("Audio-Visual Appliance Type").Classifications.Add(audioVisualApplianceClassification)

        model.Tables("Controller").Classifications.Add(controllerClassification)
        model.Tables("Controller Type").Classifications.Add(controllerClassification)

        model.Tables("Duct Segment").Classifications.Add(ductSegmentClassification)
        model.Tables("Duct Segment Type").Classifications.Add(ductSegmentClassification)

        model.Tables("Duct Fitting").Classifications.Add(ductFittingClassification)
        model.Tables("Duct Fitting Type").Classifications.Add(ductFittingClassification)

        model.Tables("Duct Silencer").Classifications.Add(ductSilencerClassification)
        model.Tables("Duct Silencer Type").Classifications.Add(ductSilencerClassification)

        model.Tables("Electric Distribution Board").Classifications.Add(electricDistributionBoardClassification)
        model.Tables("Electric Distribution Board Type").Classifications.Add(electricDistributionBoardClassification)

        model.Tables("Switching Device").Classifications.Add(switchingDeviceClassification)
        model.Tables("Switching Device Type").Classifications.Add(switchingDeviceClassification)

        model.Tables("Junction Box").Classifications.Add(junctionBoxClassification)
        model.Tables("Junction Box Type").Classifications.Add(junctionBoxClassification)

        model.Tables("Protective Device").Classifications.Add(protectiveDeviceClassification)
        model.Tables("Protective Device Type").Classifications.Add(protectiveDeviceClassification)

        model.Tables("Motor Control Center").Classifications.Add(motorControlCenterClassification)
        model.Tables("Motor Control Center Type").Classifications.Add(motorControlCenterClassification)

        model.Tables("Protective Device Trip Unit").Classifications.Add(protectiveDeviceTripUnitClassification)
        model.Tables("Protective Device Trip Unit Type").Classifications.Add(protectiveDeviceTripUnitClassification)

        model.Tables("Cable Carrier Segment").Classifications.Add(cableCarrierSegmentClassification)
        model.Tables("Cable Carrier Segment Type").Classifications.Add(cableCarrierSegmentClassification)

        model.Tables("Cable Carrier Fitting").Classifications.Add(cableCarrierFittingClassification)
        model.Tables("Cable Carrier Fitting Type").Classifications.Add(cableCarrierFittingClassification)

        model.Tables("Cable Segment").Classifications.Add(cableSegmentClassification)
        model.Tables("Cable Segment Type").Classifications.Add(cableSegmentClassification)

        model.Tables("Outlet").Classifications.Add(outletClassification)
        model.Tables("Outlet Type").Classifications.Add(outletClassification)

        model.Tables("Sensor").Classifications.Add(sensorClassification)
        model.Tables("Sensor Type").Classifications.Add(sensorClassification)

        model.Tables("Alarm").Classifications.Add(alarmClassification)
        model.Tables("Alarm Type").Classifications.Add(alarmClassification)

        model.Tables("Pipe Segment").Classifications.Add(pipeSegmentClassification)
        model.Tables("Pipe Segment Type").Classifications.Add(pipeSegmentClassification)

        model.Tables("Pipe Fitting").Classifications.Add(pipeFittingClassification)
        model.Tables("Pipe Fitting Type").Classifications.Add(pipeFittingClassification)

        model.Tables("Lamp").Classifications.Add(lampClassification)
        model.Tables("Lamp Type").Classifications.Add(lampClassification)

        model.Tables("Electrical Flow Treatment Device").Classifications.Add(electricalFlowTreatmentDeviceClassification)
        model.Tables("Electrical Flow Treatment Device Type").Classifications.Add(electricalFlowTreatmentDeviceClassification)
        ' The storage and treatment device tables each take their own node, even though both
        ' nodes, like the Lamp node, carry code 23.40.10.10.
        model.Tables("Electrical Flow Storage Device").Classifications.Add(electricalFlowStorageDeviceClassification)
        model.Tables("Electrical Flow Storage Device Type").Classifications.Add(electricalFlowStorageDeviceClassification)

        ' Both Shell tables take the element-level Shell node. The Shell System and Closed Shell
        ' nodes go to other tables further down.
        model.Tables("Shell").Classifications.Add(shellClassification)
        model.Tables("Shell Style").Classifications.Add(shellClassification)

        model.Tables("Structural Member").Classifications.Add(structuralMemberClassification)
        model.Tables("Structural Member Part").Classifications.Add(structuralMemberClassification)

        model.Tables("Column").Classifications.Add(columnClassification)
        model.Tables("Column Style").Classifications.Add(columnClassification)

        model.Tables("Beam").Classifications.Add(beamClassification)
        model.Tables("Beam Style").Classifications.Add(beamClassification)

        ' Member and Member Style reuse the Structural Member node instead of having a node of
        ' their own. Rows from the Member tables and the Structural Member tables therefore fall
        ' under one entry.
        model.Tables("Member").Classifications.Add(structuralMemberClassification)
        model.Tables("Member Style").Classifications.Add(structuralMemberClassification)

        model.Tables("Thermal Insulation").Classifications.Add(insulationClassification)

        model.Tables("Chimney").Classifications.Add(chimneyClassification)

        model.Tables("Building Envelope").Classifications.Add(buildingEnvelopeClassification)
        model.Tables("Building Envelope Standard Case").Classifications.Add(buildingEnvelopeClassification)

        ' The Aggregate table is given the Planting node, together with the Planting and Planting
        ' Type tables.
        model.Tables("Aggregate").Classifications.Add(plantingClassification)
        model.Tables("Planting").Classifications.Add(plantingClassification)
        model.Tables("Planting Type").Classifications.Add(plantingClassification)

        model.Tables("Drainage System").Classifications.Add(drainageSystemClassification)

        model.Tables("Boundary Condition").Classifications.Add(boundaryConditionClassification)

        model.Tables("Parking Lot").Classifications.Add(parkingLotClassification)
        model.Tables("Parking Lot Standard Case").Classifications.Add(parkingLotClassification)

        model.Tables("Platform Crossing").Classifications.Add(platformCrossingClassification)

        model.Tables("Fire Equipment Furniture").Classifications.Add(fireEquipmentFurnitureClassification)
        model.Tables("Fire Equipment Furniture Type").Classifications.Add(fireEquipmentFurnitureClassification)
        model.Tables("Furniture").Classifications.Add(furnitureClassification)
        model.Tables("Furniture Type").Classifications.Add(furnitureClassification)

        model.Tables("Bathroom Fitting").Classifications.Add(bathroomFittingClassification)
        model.Tables("Bathroom Fitting Type").Classifications.Add(bathroomFittingClassification)
        model.Tables("Bathroom Furniture").Classifications.Add(bathroomFurnitureClassification)
        model.Tables("Bathroom Furniture Type").Classifications.Add(bathroomFurnitureClassification)


        model.Tables("Bathroom Accessory").Classifications.Add(bathroomAccessoryClassification)
        model.Tables("Bathroom Accessory Type").Classifications.Add(bathroomAccessoryClassification)

        model.Tables("Road").Classifications.Add(roadClassification)
        model.Tables("Road Type").Classifications.Add(roadClassification)
        model.Tables("Track Site").Classifications.Add(trackSiteClassification)

        model.Tables("Sanitary Terminal").Classifications.Add(sanitaryTerminalClassification)
        model.Tables("Sanitary Terminal Type").Classifications.Add(sanitaryTerminalClassification)

        ' The Space node is shared by three tables: Space, Space Type and Standard Case 3.
        model.Tables("Space").Classifications.Add(roomClassification)
        model.Tables("Space Type").Classifications.Add(roomClassification)
        model.Tables("Standard Case 3").Classifications.Add(roomClassification)

        ' Template Type 1 and Template Type 2 take the Furnishing Element node, while Template
        ' Type 3 further down takes the Curtain Wall System node. These tables are told apart only
        ' by these exact names.
        model.Tables("Template Type 1").Classifications.Add(furnishingElementClassification)
        model.Tables("Template Type 2").Classifications.Add(furnishingElementClassification)

        model.Tables("Furnishing Element").Classifications.Add(furnishingElementClassification)
        model.Tables("Furnishing Element Type").Classifications.Add(furnishingElementClassification)

        model.Tables("Curtain Wall").Classifications.Add(curtainWallClassification)
        model.Tables("Curtain Wall Type").Classifications.Add(curtainWallClassification)
        model.Tables("Curtain Wall Standard Case").Classifications.Add(curtainWallClassification)

        ' Curtain wall tables and wall component assembly tables get separate nodes that share
        ' code 23.30.10.70. The Curtain Wall node goes to the element tables, and the Curtain Wall
        ' System node goes to the assembly tables and Template Type 3.
        model.Tables("Wall Component Assembly").Classifications.Add(curtainWallSystemClassification)
        model.Tables("Wall Component Assembly Type").Classifications.Add(curtainWallSystemClassification)
        model.Tables("Template Type 3").Classifications.Add(curtainWallSystemClassification)

        model.Tables("Passage").Classifications.Add(passageClassification)
        model.Tables("Passage Type").Classifications.Add(passageClassification)
        ' Representation Item shares the Passage node with the two Passage tables.
        model.Tables("Representation Item").Classifications.Add(passageClassification)


        ' The Railway tables take the Railway node, code 43.40, while Railway Carrier takes its
        ' own node with code 43.40.20.20.50 instead of sharing it.
        model.Tables("Railway").Classifications.Add(railwayClassification)
        model.Tables("Railway Type").Classifications.Add(railwayClassification)
        model.Tables("Railway Carrier").Classifications.Add(railwayCarrierClassification)

        model.Tables("Railway Part").Classifications.Add(railwayPartClassification)
        ' The parametrization table is grouped with Railway Part, so both tables resolve to the
        ' same node.
        model.Tables("Parametrization of Railway Part").Classifications.Add(railwayPartClassification)

        model.Tables("Railway Surface").Classifications.Add(railwaySurfaceClassification)
        model.Tables("Railway Subgrade").Classifications.Add(railwaySubgradeClassification)

        model.Tables("Tendon Conduit").Classifications.Add(tendonConduitClassification)
        model.Tables("Tendon Conduit Type").Classifications.Add(tendonConduitClassification)
        model.Tables("Tendon Anchor").Classifications.Add(tendonAnchorClassification)
        model.Tables("Tendon Anchor Type").Classifications.Add(tendonAnchorClassification)

        model.Tables("Plate System").Classifications.Add(plateSystemClassification)
        model.Tables("Plate").Classifications.Add(plateClassification)
        model.Tables("Plate Type").Classifications.Add(plateClassification)
        model.Tables("Plate Style").Classifications.Add(plateClassification)

        ' Beam as Stiffener and Curve2D are grouped under Beam System, not under the Beam node
        ' that was attached to Beam and Beam Style.
        model.Tables("Beam System").Classifications.Add(beamSystemClassification)
        model.Tables("Beam as Stiffener").Classifications.Add(beamSystemClassification)
        model.Tables("Curve2D").Classifications.Add(beamSystemClassification)

        ' Swept Surface and Section Curve2D take the Shell System node, while Closed Shell and
        ' Curve Segment take the Closed Shell node. Both of those nodes pass code 43.30.40.40.
        model.Tables("Swept Surface").Classifications.Add(shellSystemClassification)
        model.Tables("Section Curve2D").Classifications.Add(shellSystemClassification)
        model.Tables("Closed Shell").Classifications.Add(closedShellClassification)
        model.Tables("Curve Segment").Classifications.Add(closedShellClassification)

        ' This is the second attachment for these two box tables, added on top of the Air Terminal
        ' node from earlier. Ventilation System Part gets only this one.
        model.Tables("Air Terminal Box").Classifications.Add(ventilationSystemClassification)
        model.Tables("Air Terminal Box Shape").Classifications.Add(ventilationSystemClassification)
        model.Tables("Ventilation System Part").Classifications.Add(ventilationSystemClassification)

        ' Curve Stream and Circle Stream go under the Audio-Visual System node. That node is
        ' separate from the Audio-Visual Appliance node used by the appliance tables.
        model.Tables("Curve Stream").Classifications.Add(audioVisualSystemClassification)
        model.Tables("Circle Stream").Classifications.Add(audioVisualSystemClassification)

        ' Both Direction Component tables join the Ventilation System node. That brings its total
        ' to five tables: the two box tables, Ventilation System Part and these two.
        model.Tables("Direction Component (Directed)").Classifications.Add(ventilationSystemClassification)
        model.Tables("Direction Component (Undirected)").Classifications.Add(ventilationSystemClassification)

        ' The merge runs last so that it sees the complete IFC4 tree with all table attachments in
        ' place. When the flag is False, the method ends with only the IFC4 hierarchy built.
        If mergeIfc2x3Classification Then
            ' Only the model is handed over, so none of the node locals built above reach the
            ' merge step, which has to work from the model itself.
            Ifc2x3Merge.MergeIfc2x3ModelHierarchyClassification(model)
        End If
    End Sub

End Class
End Namespace
