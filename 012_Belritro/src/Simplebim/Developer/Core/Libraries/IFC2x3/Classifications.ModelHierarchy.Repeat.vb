' Builds a tree of semantic classifications inside the model's data cube, then attaches selected
' nodes of that tree to tables of the same model. Seven nodes are added directly through
' model.Cube.Classifications.Add, each under the key returned by GetModelHierarchyRootKey and
' tagged with the source from Identities.GetIAIIdenitificationSource. Every deeper node comes from
' GetModelHierarchyClassification, which receives a short code, a display label and its parent
' node. All nodes are created first. A second phase then passes the returned node objects to the
' Classifications collections of tables looked up by identifier, so every node used there must
' already hold a value.
Imports DM = Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports IDFS = Belritro.Simplebim.Developer.Core.DataCube.Identification.Schema.IfcObjectIdentification
Imports DCube = Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications

    ''' <summary>
    ''' The created nodes are not returned; afterwards they can be reached only through the cube's
    ''' classifications and the tables' collections.
    ''' </summary>
    Public Shared Sub AddModelHierarchyClassification(model As DM.Model)
        ' Root of three branches: ModelHeader, TRObjekt and TRSpace all take this node as parent.
        ' The final True is passed the same way on all seven direct Add calls in this method.
        Dim ModelHierarchyRoot As DCube.Identification.SemanticClassification = model.Cube.Classifications.Add(GetModelHierarchyRootKey,
                                                   "IfcHierarchy", "Představy modelu", Identities.GetIAIIdenitificationSource(model), True)


        ' Each GetModelHierarchyClassification call takes the model, a code, a label and a parent
        ' that must already exist. That is why every parent line comes before its children.
        Dim ModelHeader As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "HeirTR", "Hlavička", ModelHierarchyRoot)

        ' These nine nodes hang directly under ModelHeader.
        Dim TRDrawing As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Dv", "Výkresy", ModelHeader)
        Dim TRSpaceDim As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Pv", "Výměry", ModelHeader)
        Dim TRGuideline As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Vo", "Vodící čáry", ModelHeader)
        Dim TRRosette As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ro", "Růžice", ModelHeader)
        Dim TRPosition As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Po", "Pozice", ModelHeader)
        Dim TRDeclineTitle As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ns", "Nadpis", ModelHeader)
        Dim TRText As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Tx", "Text", ModelHeader)
        Dim TRScale As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Mě", "Měřítko", ModelHeader)
        Dim TRVectFont As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "VF", "Vektorová písma", ModelHeader)

        ' Four more direct children of ModelHeader follow. TRConversionContrUnit is the only
        ' header child that receives children of its own.
        Dim TRTable As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ta", "Tabulace", ModelHeader)
        Dim TRMeasurement As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Mr", "Měrné jednotky", ModelHeader)
        Dim TRGeoreference As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "GR", "Geografické reference", ModelHeader)

        Dim TRConversionContrUnit As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "JP", "Jednotky převodu", ModelHeader)

        ' These six nodes take TRConversionContrUnit as parent, which places them three levels
        ' below ModelHierarchyRoot: root, ModelHeader, TRConversionContrUnit, node.
        Dim TRExtProjection As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "RP", "Rozvržení pohledu", TRConversionContrUnit)
        Dim TRExtVariant As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "VR", "Vzory rovin", TRConversionContrUnit)
        Dim TRInsertIdent As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "ZV", "Značky vložky", TRConversionContrUnit)
        Dim TROpenClose As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "DO", "Směr otevření", TRConversionContrUnit)
        Dim TRCompletExt As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "DP", "Dokončující provedení", TRConversionContrUnit)
        Dim TRModelProjection As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ct", "Pohledy", TRConversionContrUnit)

        ' TRObjekt is parented to ModelHierarchyRoot, while TRBuilding on the next line is
        ' parented to ModelHeader, so the two land in different branches.
        Dim TRObjekt As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ob", "Objekt", ModelHierarchyRoot)
        Dim TRBuilding As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Bv", "Budovy", ModelHeader)

        ' TRSpace is a direct child of the root, a sibling of ModelHeader and TRObjekt.
        Dim TRSpace As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Pr", "Prostory", ModelHierarchyRoot)


        ' Second node added directly at the root key. Its subtree supplies the nodes later linked
        ' to the beam, member, ramp, membrane, head stand, curtain wall and spatial reference
        ' frame tables.
        Dim TRSCust3 As DCube.Identification.SemanticClassification = model.Cube.Classifications.Add(GetModelHierarchyRootKey,
                                             "IfcBuildingElement", "Konstrukční (hmota)", Identities.GetIAIIdenitificationSource(model), True)

        ' TRAccessory sits between TRSCust3 and TRProfile, giving TRProfile a depth of two below
        ' TRSCust3.
        Dim TRAccessory As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Pl", "Příslušenství", TRSCust3)
        Dim TRProfile As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "P", "Profil", TRAccessory)

        ' Direct children of TRSCust3. The numeric suffixes do not follow creation order: TRPTyp13
        ' comes right after TRPTyp11, and TRPTyp12 is created last in this group.
        Dim TRPTyp3 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Dv", "Dveře", TRSCust3)
        Dim TRPTyp4 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ok", "Okna", TRSCust3)
        Dim TRPTyp5 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Sc", "Schodiště", TRSCust3)
        Dim TRPTyp6 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Zv", "Zábradlí", TRSCust3)
        Dim TRPTyp7 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Vo", "Vodorovná konstrukce", TRSCust3)
        Dim TRPTyp8 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "SvK", "Svislá konstrukce", TRSCust3)
        Dim TRPTyp9 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Km", "Komín", TRSCust3)
        Dim TRPTyp10 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Šá", "Šachta", TRSCust3)
        Dim TRPTyp11 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Br", "Brandmauer", TRSCust3)
        ' TRPTyp13 heads a three-level subtree: TRPTyp14 sits under it, with TRPTyp15, TRPTyp16
        ' and TRPTyp17 under TRPTyp14.
        Dim TRPTyp13 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "KLs", "Konstrukce lodi a střechy", TRSCust3)
        Dim TRPTyp14 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ku", "Konstrukce", TRPTyp13)
        Dim TRPTyp15 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "VaK", "Vazník", TRPTyp14)
        Dim TRPTyp16 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Vz", "Vaznice", TRPTyp14)
        Dim TRPTyp17 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Kr", "Krokev", TRPTyp14)
        ' Back at the TRSCust3 level: TRPTyp18 through TRPTyp21 and TRPTyp12 are siblings of
        ' TRPTyp13, not its children.
        Dim TRPTyp18 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Pla", "Pochozí lávka", TRSCust3)
        Dim TRPTyp19 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "MK", "Membránová konstrukce", TRSCust3)
        Dim TRPTyp20 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Os", "Osvětlovací stožár", TRSCust3)
        Dim TRPTyp21 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Da", "Dalekovod", TRSCust3)
        Dim TRPTyp12 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Bo", "Bouře", TRSCust3)

        ' Third directly added node. Both of its children, TRCurve and TRText1, are later linked
        ' to the IfcAnnotation table.
        Dim TRAnoty As DCube.Identification.SemanticClassification = model.Cube.Classifications.Add(GetModelHierarchyRootKey,
                                             "IfcAnnotation", "Anotace", Identities.GetIAIIdenitificationSource(model), True)

        Dim TRCurve As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Čá", "Čára", TRAnoty)
        Dim TRText1 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Pt", "Povrchová úprava", TRAnoty)

        ' Fourth directly added node. Each of its eight children is linked to at least two tables
        ' in the linking phase; TRInventory goes to five.
        Dim TRPTyp2 As DCube.Identification.SemanticClassification = model.Cube.Classifications.Add(GetModelHierarchyRootKey,
                                             "IfcFurnishingElement", "Vybavení", Identities.GetIAIIdenitificationSource(model), True)
        Dim TRZarFur As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ba", "Baterie", TRPTyp2)
        Dim TRKotel As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ko", "Kotle", TRPTyp2)
        Dim TRRadiatory As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ra", "Radiatory", TRPTyp2)
        Dim TRZarizeniVeto As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ve", "Elektro vedení", TRPTyp2)
        Dim TRPipe As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Pi", "Trubní vedení", TRPTyp2)
        Dim TRLuminaires As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "St", "Svítidla", TRPTyp2)
        Dim TRElektroinstalace As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ow", "Rozváděče", TRPTyp2)
        Dim TRInventory As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Ze", "Zařízení", TRPTyp2)

        ' Fifth directly added node. Its three children map onto zone tables, with TRPTyp23 shared
        ' by IfcZone and IfcSpaceZone.
        Dim TRPTyp22 As DCube.Identification.SemanticClassification = model.Cube.Classifications.Add(GetModelHierarchyRootKey,
                                             "IfcZone", "Zóny", Identities.GetIAIIdenitificationSource(model), True)
        Dim TRPTyp23 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "PrZo", "Prostorová zóna", TRPTyp22)
        Dim TRPTyp24 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "FuZo", "Funkční zóna", TRPTyp22)
        Dim TRPTyp25 As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "DoZo", "Dopravní zóna", TRPTyp22)

        ' Sixth directly added node. Each of its three children goes to the same four tables:
        ' IfcZone, IfcSpaceZone, IfcFunctionalZone and IfcTrafficalZone.
        Dim TRCust As DCube.Identification.SemanticClassification = model.Cube.Classifications.Add(GetModelHierarchyRootKey,
                                             "IfcDistributionControlElement", "Regulační prvky", Identities.GetIAIIdenitificationSource(model), True)
        Dim TRCust_NabPnut As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "NpP", "Nabídková počítadla / pneupošta", TRCust)
        Dim TRCust_SpListZj As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "Sp", "Seznamy paměťové", TRCust)
        Dim TRCust_SiSiPe As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "SS", "Sítě SP", TRCust)

        ' Seventh and last directly added node, with TRHromUtul as its single child.
        Dim TRKomun As DCube.Identification.SemanticClassification = model.Cube.Classifications.Add(GetModelHierarchyRootKey,
                                             "IfcAddress", "Komunikace", Identities.GetIAIIdenitificationSource(model), True)
        Dim TRHromUtul As DCube.Identification.SemanticClassification = GetModelHierarchyClassification(model, "HsS", "Hromosvod", TRKomun)

        ' Linking phase: each statement looks up a table in model.Tables by its identifier and
        ' adds an already created node to that table's Classifications. One node may go to several
        ' tables, and one table may receive several nodes. For example, IfcZone receives four: the
        ' three TRCust children and TRPTyp23.
        model.Tables.Item(IDFS.IfcZone.Identifier).Classifications.Add(TRCust_NabPnut)
        model.Tables.Item(IDFS.IfcSpaceZone.Identifier).Classifications.Add(TRCust_NabPnut)
        model.Tables.Item(IDFS.IfcFunctionalZone.Identifier).Classifications.Add(TRCust_NabPnut)
        model.Tables.Item(IDFS.IfcTrafficalZone.Identifier).Classifications.Add(TRCust_NabPnut)

        model.Tables.Item(IDFS.IfcZone.Identifier).Classifications.Add(TRCust_SpListZj)
        model.Tables.Item(IDFS.IfcSpaceZone.Identifier).Classifications.Add(TRCust_SpListZj)
        model.Tables.Item(IDFS.IfcFunctionalZone.Identifier).Classifications.Add(TRCust_SpListZj)
        model.Tables.Item(IDFS.IfcTrafficalZone.Identifier).Classifications.Add(TRCust_SpListZj)

        model.Tables.Item(IDFS.IfcZone.Identifier).Classifications.Add(TRCust_SiSiPe)
        model.Tables.Item(IDFS.IfcSpaceZone.Identifier).Classifications.Add(TRCust_SiSiPe)
        model.Tables.Item(IDFS.IfcFunctionalZone.Identifier).Classifications.Add(TRCust_SiSiPe)
        model.Tables.Item(IDFS.IfcTrafficalZone.Identifier).Classifications.Add(TRCust_SiSiPe)

        ' TRHromUtul goes to two tables. IfcLectrical appears again below, so this method hands it
        ' seven nodes in all: TRHromUtul, TRZarizeniVeto, TRLuminaires, TRElektroinstalace,
        ' TRInventory, TRPTyp20 and TRPTyp21.
        model.Tables.Item(IDFS.IfcAddress.Identifier).Classifications.Add(TRHromUtul)
        model.Tables.Item(IDFS.IfcLectrical.Identifier).Classifications.Add(TRHromUtul)

        ' TRText1 is the only node this method adds to the IfcElement table.
        model.Tables.Item(IDFS.IfcAnnotation.Identifier).Classifications.Add(TRText1)
        model.Tables.Item(IDFS.IfcReyonEigentum.Identifier).Classifications.Add(TRText1)
        model.Tables.Item(IDFS.IfcElement.Identifier).Classifications.Add(TRText1)

        ' IfcZone and IfcSpaceZone share TRPTyp23, while IfcFunctionalZone and IfcTrafficalZone
        ' each get a node of their own.
        model.Tables.Item(IDFS.IfcZone.Identifier).Classifications.Add(TRPTyp23)
        model.Tables.Item(IDFS.IfcSpaceZone.Identifier).Classifications.Add(TRPTyp23)
        model.Tables.Item(IDFS.IfcFunctionalZone.Identifier).Classifications.Add(TRPTyp24)
        model.Tables.Item(IDFS.IfcTrafficalZone.Identifier).Classifications.Add(TRPTyp25)

        ' IfcFurnishings receives seven of the eight TRPTyp2 children, starting with TRZarFur
        ' here.
        model.Tables.Item(IDFS.IfcFurnishings.Identifier).Classifications.Add(TRZarFur)
        model.Tables.Item(IDFS.IfcSanitary.Identifier).Classifications.Add(TRZarFur)

        model.Tables.Item(IDFS.IfcFurnishings.Identifier).Classifications.Add(TRKotel)
        model.Tables.Item(IDFS.IfcBolier.Identifier).Classifications.Add(TRKotel)
        model.Tables.Item(IDFS.IfcTherm.Identifier).Classifications.Add(TRKotel)

        model.Tables.Item(IDFS.IfcFurnishings.Identifier).Classifications.Add(TRRadiatory)
        model.Tables.Item(IDFS.IfcRadiators.Identifier).Classifications.Add(TRRadiatory)
        model.Tables.Item(IDFS.IfcTherm.Identifier).Classifications.Add(TRRadiatory)

        model.Tables.Item(IDFS.IfcFurnishings.Identifier).Classifications.Add(TRZarizeniVeto)
        model.Tables.Item(IDFS.IfcLectrical.Identifier).Classifications.Add(TRZarizeniVeto)
        model.Tables.Item(IDFS.IfcElectronical.Identifier).Classifications.Add(TRZarizeniVeto)

        ' TRPipe is the one TRPTyp2 child not added to IfcFurnishings. It goes to IfcGas,
        ' IfcFittingReVert and IfcMechanical instead.
        model.Tables.Item(IDFS.IfcGas.Identifier).Classifications.Add(TRPipe)
        model.Tables.Item(IDFS.IfcFittingReVert.Identifier).Classifications.Add(TRPipe)
        model.Tables.Item(IDFS.IfcMechanical.Identifier).Classifications.Add(TRPipe)

        model.Tables.Item(IDFS.IfcFurnishings.Identifier).Classifications.Add(TRLuminaires)
        model.Tables.Item(IDFS.IfcLectrical.Identifier).Classifications.Add(TRLuminaires)
        model.Tables.Item(IDFS.IfcLightFixture.Identifier).Classifications.Add(TRLuminaires)

        model.Tables.Item(IDFS.IfcFurnishings.Identifier).Classifications.Add(TRElektroinstalace)
        model.Tables.Item(IDFS.IfcEBoard.Identifier).Classifications.Add(TRElektroinstalace)
        model.Tables.Item(IDFS.IfcLectrical.Identifier).Classifications.Add(TRElektroinstalace)
        model.Tables.Item(IDFS.IfcElectronical.Identifier).Classifications.Add(TRElektroinstalace)

        ' TRInventory is the most widely linked node in this method, added to five tables.
        model.Tables.Item(IDFS.IfcFurnishings.Identifier).Classifications.Add(TRInventory)
        model.Tables.Item(IDFS.IfcEQ.Identifier).Classifications.Add(TRInventory)
        model.Tables.Item(IDFS.IfcFire.Identifier).Classifications.Add(TRInventory)
        model.Tables.Item(IDFS.IfcLectrical.Identifier).Classifications.Add(TRInventory)
        model.Tables.Item(IDFS.IfcElectronical.Identifier).Classifications.Add(TRInventory)

        ' The three leaves of the TRPTyp14 subtree each go to exactly one table. TRPTyp13 and
        ' TRPTyp14 themselves are added to no table here.
        model.Tables.Item(IDFS.IfcBeamAll.Identifier).Classifications.Add(TRPTyp15)
        model.Tables.Item(IDFS.IfcRMember_Model.Identifier).Classifications.Add(TRPTyp16)
        model.Tables.Item(IDFS.IfcFMember_Model.Identifier).Classifications.Add(TRPTyp17)

        ' TRPTyp18 is shared by the two ramp tables.
        model.Tables.Item(IDFS.IfcRamp_RampFlight.Identifier).Classifications.Add(TRPTyp18)
        model.Tables.Item(IDFS.IfcRamp_StairFlight.Identifier).Classifications.Add(TRPTyp18)

        model.Tables.Item(IDFS.IfcMembr.Identifier).Classifications.Add(TRPTyp19)
        model.Tables.Item(IDFS.IfcMembr_Angl.Identifier).Classifications.Add(TRPTyp19)

        ' TRPTyp20 and TRPTyp21 go to the same three tables, so each of those tables receives both
        ' nodes.
        model.Tables.Item(IDFS.IfcHeadStand.Identifier).Classifications.Add(TRPTyp20)
        model.Tables.Item(IDFS.IfcLectrical.Identifier).Classifications.Add(TRPTyp20)
        model.Tables.Item(IDFS.IfcLectricEQ_CableTransmission.Identifier).Classifications.Add(TRPTyp20)

        model.Tables.Item(IDFS.IfcHeadStand.Identifier).Classifications.Add(TRPTyp21)
        model.Tables.Item(IDFS.IfcLectrical.Identifier).Classifications.Add(TRPTyp21)
        model.Tables.Item(IDFS.IfcLectricEQ_CableTransmission.Identifier).Classifications.Add(TRPTyp21)

        ' TRPTyp12 goes only to IfcCurtain_Wall.
        model.Tables.Item(IDFS.IfcCurtain_Wall.Identifier).Classifications.Add(TRPTyp12)

        ' After this line, IfcAnnotation holds both children of TRAnoty; TRText1 was added
        ' earlier.
        model.Tables.Item(IDFS.IfcAnnotation.Identifier).Classifications.Add(TRCurve)

        ' TRProfile is the last node linked. It exists only because TRAccessory was created before
        ' it in the first phase.
        model.Tables.Item(IDFS.IfcSpatialReferenceFrame.Identifier).Classifications.Add(TRProfile)

    End Sub

End Class
End Namespace
