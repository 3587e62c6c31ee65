Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4
    Partial Public Class Classifications

        ''' <summary>
        ''' NoInlining keeps this method as its own frame, so it is never merged into a caller by
        ''' the JIT and shows up under its own name in stack traces.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Sub AddClauseMajorCategories(parent As ClassificationBase, cube As Cube)
            ' The key's second part is repeated as the "Arbor" tag, so the tree key can be read
            ' from metadata without taking the predefined key apart.
            Dim laetateAzure As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "LAETATEAZURE"), "VENTILATIONVERTICALCHEMINEE", "VentilationVerticaleParConduitDeCheminee", DC.Identities.GetBsiIdentificationSource(cube), parent)
            ' Metadata is set on the object that Add returns, so Add must run first. The tag
            ' belongs to this classification alone, not to the parent or the group.
            laetateAzure.Metadata.SetItem("Arbor", "LAETATEAZURE")
            ' Every entry below ends with this same call without a value, so each classification
            ' this method adds carries the ArborFullIdentifier item next to its Arbor tag.
            laetateAzure.Metadata.SetItem("ArborFullIdentifier")
            ' From here on every entry follows the same three steps: Add, then the "Arbor" tag
            ' with the same text as the key's second argument, then the "ArborFullIdentifier"
            ' marker. Keep these two strings equal when editing an entry.
            Dim plomb As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "PLOMB"), "PLOMBTUYAU", "PourTuyauEnPlomb", DC.Identities.GetBsiIdentificationSource(cube), parent)
            plomb.Metadata.SetItem("Arbor", "PLOMB")
            ' This SetItem is given the key alone with no value, so only the entry's key is
            ' stored.
            plomb.Metadata.SetItem("ArborFullIdentifier")
            ' PONTPLOMB contains PLOMB from the entry above but is a separate key string, so code
            ' that matches on a substring of the tree key would hit both entries.
            Dim pontPlomb As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "PONTPLOMB"), "PONTOYEMENTPLOMB", "PontoyementEnPlomb", DC.Identities.GetBsiIdentificationSource(cube), parent)
            pontPlomb.Metadata.SetItem("Arbor", "PONTPLOMB")
            pontPlomb.Metadata.SetItem("ArborFullIdentifier")
            ' The second and third arguments are both plain strings, so swapping the code and the
            ' descriptive name still compiles. Only reading the entry shows which is which.
            Dim bacAtonneRotatif As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "BACATONNEROTATIFCH"), "BACAVECMATELOTDECH", "AvecMatelotDeCheminee", DC.Identities.GetBsiIdentificationSource(cube), parent)
            bacAtonneRotatif.Metadata.SetItem("Arbor", "BACATONNEROTATIFCH")
            bacAtonneRotatif.Metadata.SetItem("ArborFullIdentifier")
            ' DC.Identities.GetBsiIdentificationSource(cube) is called again for each entry rather
            ' than kept in a local, so every Add receives whatever that call returns when the
            ' entry is made.
            Dim chatier As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "CHATIER"), "CHATIEREDEREBORD", "ChatiereDeRebord", DC.Identities.GetBsiIdentificationSource(cube), parent)
            chatier.Metadata.SetItem("Arbor", "CHATIER")
            chatier.Metadata.SetItem("ArborFullIdentifier")
            ' All entries receive the same parent argument, and none of them is passed as the
            ' parent of another.
            Dim sangleDeFixation As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "SANGLEDEFIXATION"), "CABLEDEFIXATION", "CableDeFixation", DC.Identities.GetBsiIdentificationSource(cube), parent)
            sangleDeFixation.Metadata.SetItem("Arbor", "SANGLEDEFIXATION")
            ' Each entry is complete once its three calls have run. If a later Add throws, nothing
            ' in this method removes the entries already added.
            sangleDeFixation.Metadata.SetItem("ArborFullIdentifier")
            ' The local names do not always match the key or the code (here VENTELIECHEM and
            ' PIECEDEJONCTIONAVECBAC). Only the string arguments reach the cube, so the variable
            ' names carry nothing.
            Dim ventelieChem As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "VENTELIECHEM"), "PIECEDEJONCTIONAVECBAC", "PieceDeJonctionAvecBac", DC.Identities.GetBsiIdentificationSource(cube), parent)
            ventelieChem.Metadata.SetItem("Arbor", "VENTELIECHEM")
            ventelieChem.Metadata.SetItem("ArborFullIdentifier")
            ' The Arbor tag copies only the key's second part. Neither the code
            ' BUSEPRINCIPALEDEMANCHON nor the name reaches the metadata, so a search of Arbor tags
            ' finds this entry only by VENTEBOISBBOIS.
            Dim venteBois As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "VENTEBOISBBOIS"), "BUSEPRINCIPALEDEMANCHON", "BusePrincipaleDeTravail", DC.Identities.GetBsiIdentificationSource(cube), parent)
            venteBois.Metadata.SetItem("Arbor", "VENTEBOISBBOIS")
            venteBois.Metadata.SetItem("ArborFullIdentifier")
            ' Code and tree key may be the same text. They are passed separately, so changing one
            ' does not change the other.
            Dim vitreBiface As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "VITREBIFACE"), "VITREBIFACE", "VitreBifacial", DC.Identities.GetBsiIdentificationSource(cube), parent)
            vitreBiface.Metadata.SetItem("Arbor", "VITREBIFACE")
            vitreBiface.Metadata.SetItem("ArborFullIdentifier")
            ' Like VITREBIFACE before it, VITREMONTCONTINU uses one text for key and code. The
            ' name PareClos shares nothing with either.
            Dim vitreMontContinu As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "VITREMONTCONTINU"), "VITREMONTCONTINU", "PareClos", DC.Identities.GetBsiIdentificationSource(cube), parent)
            vitreMontContinu.Metadata.SetItem("Arbor", "VITREMONTCONTINU")
            vitreMontContinu.Metadata.SetItem("ArborFullIdentifier")
            ' This descriptive name is used again for the next entry. Entries here are told apart
            ' by key and code, not by name.
            Dim ccpPorteDivPiece As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "CCPSECPORTEDIVPIECE"), "CCPORTEVERREDEMIPLEIN", "CloisonneFixeEnCarreauxDeVeritableVerreeAvecPortesEtoroperantesMiplein", DC.Identities.GetBsiIdentificationSource(cube), parent)
            ccpPorteDivPiece.Metadata.SetItem("Arbor", "CCPSECPORTEDIVPIECE")
            ccpPorteDivPiece.Metadata.SetItem("ArborFullIdentifier")
            Dim ccpPorteDivOff As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "CCPSECPORTEDIVOFF"), "CCPORTEPVCMIPLEIN", "CloisonneFixeEnCarreauxDeVeritableVerreeAvecPortesEtoroperantesMiplein", DC.Identities.GetBsiIdentificationSource(cube), parent)
            ccpPorteDivOff.Metadata.SetItem("Arbor", "CCPSECPORTEDIVOFF")
            ccpPorteDivOff.Metadata.SetItem("ArborFullIdentifier")
            ' Code and name are the same short string here. The key is what separates this entry
            ' from the two before it.
            Dim divPieceMiPlein As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "DIVPIECECCPORTEMIPLEIN"), "IDEM", "IDEM", DC.Identities.GetBsiIdentificationSource(cube), parent)
            divPieceMiPlein.Metadata.SetItem("Arbor", "DIVPIECECCPORTEMIPLEIN")
            divPieceMiPlein.Metadata.SetItem("ArborFullIdentifier")
            Dim tePressAcct As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "TEPRESSACCT"), "PLANCHELLE", "PlancheMinceEnTraversesEtContreventS", DC.Identities.GetBsiIdentificationSource(cube), parent)
            tePressAcct.Metadata.SetItem("Arbor", "TEPRESSACCT")
            tePressAcct.Metadata.SetItem("ArborFullIdentifier")
            ' Short codes such as "FQ", "MA" and "E100" are stored exactly as written, like the
            ' longer ones.
            Dim chesPrise As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "CHESPRISE"), "FQ", "FQ", DC.Identities.GetBsiIdentificationSource(cube), parent)
            chesPrise.Metadata.SetItem("Arbor", "CHESPRISE")
            chesPrise.Metadata.SetItem("ArborFullIdentifier")
            ' MA is both code and name. Like FQ above, the short string gives no hint of the key
            ' MORTAASB, which only the Arbor tag and the predefined key carry.
            Dim mortaAsb As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "MORTAASB"), "MA", "MA", DC.Identities.GetBsiIdentificationSource(cube), parent)
            mortaAsb.Metadata.SetItem("Arbor", "MORTAASB")
            mortaAsb.Metadata.SetItem("ArborFullIdentifier")
            Dim enduitCos As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "ENDUITCOS"), "E100", "E100", DC.Identities.GetBsiIdentificationSource(cube), parent)
            enduitCos.Metadata.SetItem("Arbor", "ENDUITCOS")
            enduitCos.Metadata.SetItem("ArborFullIdentifier")
            ' Entries are added one after another in the order written. This method applies no
            ' sorting by key, code or name.
            Dim ddIncline As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "DDINCLINE"), "ESCALIERDECOMBLE", "EscalierDeComble", DC.Identities.GetBsiIdentificationSource(cube), parent)
            ddIncline.Metadata.SetItem("Arbor", "DDINCLINE")
            ddIncline.Metadata.SetItem("ArborFullIdentifier")
            ' ENDUITPROTECTION and ENDUITCOS share the ENDUIT start but are separate keys, and
            ' their codes, ENDUITDEPROTECTION and E100, are worded differently.
            Dim enduitProtection As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "ENDUITPROTECTION"), "ENDUITDEPROTECTION", "EnduitDeProtection", DC.Identities.GetBsiIdentificationSource(cube), parent)
            enduitProtection.Metadata.SetItem("Arbor", "ENDUITPROTECTION")
            enduitProtection.Metadata.SetItem("ArborFullIdentifier")
            ' BANDERAMPERHELICOIDAL and the next key BANDERNANO share the BANDER start, and BANDER
            ' is also the next entry's code. The three strings play different roles, and nothing
            ' here links them.
            Dim banderHelicoidal As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "BANDERAMPERHELICOIDAL"), "ESCALIERHELICOIDAL", "EscalierHelicoidal", DC.Identities.GetBsiIdentificationSource(cube), parent)
            banderHelicoidal.Metadata.SetItem("Arbor", "BANDERAMPERHELICOIDAL")
            banderHelicoidal.Metadata.SetItem("ArborFullIdentifier")
            ' The descriptive name is written in upper case here, unlike most entries. It is
            ' passed through as is, with no case handling in this method.
            Dim banderNano As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "BANDERNANO"), "BANDER", "ESCALIERBALANCEENBOIS", DC.Identities.GetBsiIdentificationSource(cube), parent)
            banderNano.Metadata.SetItem("Arbor", "BANDERNANO")
            banderNano.Metadata.SetItem("ArborFullIdentifier")
            Dim balustreMec As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "BALUSTREMEC"), "BALUSTREMETALLIQUE", "BalustradeMetallique", DC.Identities.GetBsiIdentificationSource(cube), parent)
            balustreMec.Metadata.SetItem("Arbor", "BALUSTREMEC")
            balustreMec.Metadata.SetItem("ArborFullIdentifier")
            ' BALUSTREMEC and BALUSTRECOMBI differ only after their shared BALUSTRE start, so an
            ' edit to one must keep the two keys different. What Add does with a repeated key is
            ' not decided in this method.
            Dim balustreCombi As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "BALUSTRECOMBI"), "BALUSTREMIXTE", "BalustradeMetalliqueEtBois", DC.Identities.GetBsiIdentificationSource(cube), parent)
            balustreCombi.Metadata.SetItem("Arbor", "BALUSTRECOMBI")
            balustreCombi.Metadata.SetItem("ArborFullIdentifier")
            ' BARREAPPUI is used three times here, as key part, code and Arbor tag. The name
            ' BarreAppui differs from it only in case.
            Dim barreAppui As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "BARREAPPUI"), "BARREAPPUI", "BarreAppui", DC.Identities.GetBsiIdentificationSource(cube), parent)
            barreAppui.Metadata.SetItem("Arbor", "BARREAPPUI")
            barreAppui.Metadata.SetItem("ArborFullIdentifier")
            Dim rivetteBois As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "RIVETTEBOIS"), "FIXATIONBOIS", "FixationSurSupportBois", DC.Identities.GetBsiIdentificationSource(cube), parent)
            rivetteBois.Metadata.SetItem("Arbor", "RIVETTEBOIS")
            rivetteBois.Metadata.SetItem("ArborFullIdentifier")
            ' The code FIXATIONBETON parallels FIXATIONBOIS in the entry before. That parallel
            ' exists only in these literals, and no shared constant links them.
            Dim fixBeton As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "FIXBETON"), "FIXATIONBETON", "FixationSurSupportBeton", DC.Identities.GetBsiIdentificationSource(cube), parent)
            fixBeton.Metadata.SetItem("Arbor", "FIXBETON")
            fixBeton.Metadata.SetItem("ArborFullIdentifier")
            ' Each literal in this entry is written once and appears nowhere else in the method,
            ' so a correction here touches only this line and the Arbor line that repeats the key.
            Dim porteFenVan As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "PORTEFENVAN"), "PORTEVANTAIL", "PorteEnVantaillon", DC.Identities.GetBsiIdentificationSource(cube), parent)
            porteFenVan.Metadata.SetItem("Arbor", "PORTEFENVAN")
            porteFenVan.Metadata.SetItem("ArborFullIdentifier")
            Dim placardVilla As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "PLACARDVILLA"), "PLACARDDOUBLESIDING", "PlacardDoubleSiding", DC.Identities.GetBsiIdentificationSource(cube), parent)
            placardVilla.Metadata.SetItem("Arbor", "PLACARDVILLA")
            placardVilla.Metadata.SetItem("ArborFullIdentifier")
            ' Digits inside a key such as MEN8DDIS32 are ordinary characters.
            ' GetGroupCategoryPredefinedKey receives the key exactly as written, as it does every
            ' other second argument.
            Dim men8DDis32 As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "MEN8DDIS32"), "CLOISONAMEND8ANDIS", "CloisonAMenuisAnd8LAndIs3Cantons", DC.Identities.GetBsiIdentificationSource(cube), parent)
            men8DDis32.Metadata.SetItem("Arbor", "MEN8DDIS32")
            men8DDis32.Metadata.SetItem("ArborFullIdentifier")
            ' MEN8DLIS3CPROFGLAV starts like MEN8DDIS32 above but is a different key. Its Arbor
            ' tag on the next line repeats it exactly.
            Dim men8DLisProfGlav As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "MEN8DLIS3CPROFGLAV"), "CLOISONAMENUIS8EPROFGLIS3CANTONS", "CloisonAMenuisAnd8EProfilesLAndIs3CantonsAndGlavotis", DC.Identities.GetBsiIdentificationSource(cube), parent)
            men8DLisProfGlav.Metadata.SetItem("Arbor", "MEN8DLIS3CPROFGLAV")
            men8DLisProfGlav.Metadata.SetItem("ArborFullIdentifier")
            ' HRNCISG and the code HAUTEURSOUSPLAFOND are worded differently. Only this line pairs
            ' them, and the Arbor tag below repeats the key alone.
            Dim hrnCisg As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "HRNCISG"), "HAUTEURSOUSPLAFOND", "HauteurSousplafond", DC.Identities.GetBsiIdentificationSource(cube), parent)
            hrnCisg.Metadata.SetItem("Arbor", "HRNCISG")
            hrnCisg.Metadata.SetItem("ArborFullIdentifier")
            ' Key length and code length vary independently, as LSMC with its long code shows.
            ' Nothing here checks either length.
            Dim lsmc As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "LSMC"), "LES3MONTANTSEXTREMESSUPCORNIERE", "Les3MontantsExtremesSupplementairesEnCornieres", DC.Identities.GetBsiIdentificationSource(cube), parent)
            lsmc.Metadata.SetItem("Arbor", "LSMC")
            lsmc.Metadata.SetItem("ArborFullIdentifier")
            ' HSSP3MEL has a digit inside, like MEN8DDIS32. Its code SUSPENTEECLAIRAGE, not its
            ' key, is what links it by wording to SUSPPLAF further down.
            Dim hssp3Mel As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "HSSP3MEL"), "SUSPENTEECLAIRAGE", "SuspenteEclairage", DC.Identities.GetBsiIdentificationSource(cube), parent)
            hssp3Mel.Metadata.SetItem("Arbor", "HSSP3MEL")
            hssp3Mel.Metadata.SetItem("ArborFullIdentifier")
            ' HSLSPL and NRSHTS both have names that start with SoubassementPlein. Their codes,
            ' BOUQUIN and NORME, and their keys are what tell them apart.
            Dim hslspl As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "HSLSPL"), "BOUQUIN", "SoubassementPleinEnBouquinsIsoles", DC.Identities.GetBsiIdentificationSource(cube), parent)
            hslspl.Metadata.SetItem("Arbor", "HSLSPL")
            hslspl.Metadata.SetItem("ArborFullIdentifier")
            Dim nrshts As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "NRSHTS"), "NORME", "SoubassementPleinEnNormeDexpertBois", DC.Identities.GetBsiIdentificationSource(cube), parent)
            nrshts.Metadata.SetItem("Arbor", "NRSHTS")
            nrshts.Metadata.SetItem("ArborFullIdentifier")
            ' The descriptive name matches the one in the next entry, and a longer form of it
            ' appears two entries later. Search by key or code, not by name.
            Dim hslsvps As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "HSLSVPS"), "DEMIGLACE", "SoubassementDeVitrerieVitreDeSecurite", DC.Identities.GetBsiIdentificationSource(cube), parent)
            hslsvps.Metadata.SetItem("Arbor", "HSLSVPS")
            hslsvps.Metadata.SetItem("ArborFullIdentifier")
            ' HSLSVPS3MPS is the previous key with 3MPS appended. Both keys are passed in full,
            ' and their Arbor tags also differ only by that suffix, so a prefix match on HSLSVPS
            ' finds both entries.
            Dim hslsvps3Mps As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "HSLSVPS3MPS"), "SOUBVITRECANNELUREVERTIC", "SoubassementDeVitrerieVitreDeSecurite", DC.Identities.GetBsiIdentificationSource(cube), parent)
            hslsvps3Mps.Metadata.SetItem("Arbor", "HSLSVPS3MPS")
            hslsvps3Mps.Metadata.SetItem("ArborFullIdentifier")
            ' This is the third entry of the group. Its name extends the shared
            ' SoubassementDeVitrerieVitreDeSecurite with Acontemporain, while its code OREILLEBOIS
            ' shares nothing with the other two codes.
            Dim vitrHfnsOrvsr As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "VITRHFNSORVSR"), "OREILLEBOIS", "SoubassementDeVitrerieVitreDeSecuriteAcontemporain", DC.Identities.GetBsiIdentificationSource(cube), parent)
            vitrHfnsOrvsr.Metadata.SetItem("Arbor", "VITRHFNSORVSR")
            vitrHfnsOrvsr.Metadata.SetItem("ArborFullIdentifier")
            Dim suspPlaf As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "SUSPPLAF"), "SUSPENTEPLAFOND", "SuspenteEnSousSolPourFauxPlafond", DC.Identities.GetBsiIdentificationSource(cube), parent)
            suspPlaf.Metadata.SetItem("Arbor", "SUSPPLAF")
            suspPlaf.Metadata.SetItem("ArborFullIdentifier")
            ' This tree key starts with a digit. It is an ordinary string argument and gets no
            ' special treatment here.
            Dim sixInsArb As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "6INSARB"), "COEFFDEPENSARBRE", "Sauf6InsArbre", DC.Identities.GetBsiIdentificationSource(cube), parent)
            sixInsArb.Metadata.SetItem("Arbor", "6INSARB")
            sixInsArb.Metadata.SetItem("ArborFullIdentifier")
            ' Very long codes and names go to Add unchanged. No length limit is applied in this
            ' method.
            Dim trplVisSupp As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "TRPLVISID3MSUPP"), "TAQUEONDEPLOMBCOLLEUSECTRIQUECENTRIFTVISABLEDEIXMM", "TaquephilesonDePlombAVisserAVisserDAxeExcentreEnZincDPxDPRSOuEnCuivreDPxDPRSOCollerEllesurecouvreLenveloppeesplomb3lactiquesubstratumLamailléeDemmmmmmmmmmmmmm3DEmSuprParDP", DC.Identities.GetBsiIdentificationSource(cube), parent)
            trplVisSupp.Metadata.SetItem("Arbor", "TRPLVISID3MSUPP")
            trplVisSupp.Metadata.SetItem("ArborFullIdentifier")
            ' Like the entry before it, this code runs to dozens of characters. The key
            ' PLOMBGVISDAXEXC stays short, and the Arbor tag repeats the key, not the code.
            Dim plombVisAxeExcentre As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "PLOMBGVISDAXEXC"), "TAQUEPHILEONSDEPLOMBALAFICEDEPLOMBAVISSERDAXEEXCENTREENZINCDPXDPRSOUENCUIVREDPXDPRSOCOLLER", "TaquephilesonDePlombAVisserAVisserDAxeExcentre", DC.Identities.GetBsiIdentificationSource(cube), parent)
            plombVisAxeExcentre.Metadata.SetItem("Arbor", "PLOMBGVISDAXEXC")
            plombVisAxeExcentre.Metadata.SetItem("ArborFullIdentifier")
            ' The last entry in the batch follows the same Add, Arbor, ArborFullIdentifier
            ' pattern. A new entry should copy all three steps with the same group "CLAUSEMAJOR".
            Dim ccpOalmp As SemanticClassification = cube.Classifications.Add(GetGroupCategoryPredefinedKey("CLAUSEMAJOR", "CCPOALMP"), "CARREAUXPLACOA", "CloisonneeDeCarreauxAreteGMandArasePallance", DC.Identities.GetBsiIdentificationSource(cube), parent)
            ' CCPOALMP shares only its first three letters with the CCPSECPORTEDIV keys earlier.
            ' Its Arbor tag must match it in full, not just by that prefix.
            ccpOalmp.Metadata.SetItem("Arbor", "CCPOALMP")
            ' This is the last call in the method. Once it returns, each classification made here
            ' holds both metadata items, and the caller gets nothing back because the method is a
            ' Sub.
            ccpOalmp.Metadata.SetItem("ArborFullIdentifier")
        End Sub
    End Class
End Namespace
