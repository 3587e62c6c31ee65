' Fills a dictionary that the caller supplies, mapping a fixed list of lowercase names to
' DataModel.TableType.FieldTable, so later code can look up a name and get that table type. The
' method keeps no state of its own. It writes into the dictionary it is given and returns nothing.
' Every entry goes through the indexer, so it can run on an empty or an already-filled dictionary,
' and it only adds or overwrites entries, never removes them. Whether a lookup matches these keys
' depends on the comparer the caller built the dictionary with.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class CubeLayerUpgradeIfc2x3ModelToIfc4
    Implements ICubeModelLayer


    ''' <summary>
    ''' The dictionary must not be Nothing, or the first assignment throws a NullReferenceException
    ''' before any entry is written. Assigning through the indexer does not throw on an existing
    ''' key, unlike Dictionary.Add; it replaces the stored value. So an earlier different TableType
    ''' for one of these names becomes FieldTable here, and any later write to the same key by other
    ''' code wins over this one. A second call on the same dictionary changes nothing, because it
    ''' writes identical values.
    ''' </summary>
    Private Sub AddFieldTableMappings(ByVal dictionary As Dictionary(Of String, DataModel.TableType))
        ' Every key is written in lowercase. With the default case-sensitive string comparer,
        ' looking up "IfcBuildingElementProxyType" misses while "ifcbuildingelementproxytype"
        ' hits. Callers must lower-case names before the lookup unless the dictionary was created
        ' with a case-insensitive comparer.
        dictionary("ifcbuildingelementproxytype") = DataModel.TableType.FieldTable
        dictionary("ifccolumntype") = DataModel.TableType.FieldTable
        dictionary("ifccovertype") = DataModel.TableType.FieldTable
        dictionary("ifcdoortype") = DataModel.TableType.FieldTable
        ' Every line stores the same enum member, so the order of these assignments has no effect
        ' on the result. New names can be inserted anywhere in the list, and a name accidentally
        ' repeated would only rewrite the identical value.
        dictionary("ifccurtainwalltype") = DataModel.TableType.FieldTable
        dictionary("ifceventtype") = DataModel.TableType.FieldTable
        dictionary("ifcfurnituretype") = DataModel.TableType.FieldTable
        dictionary("ifcelementcompositetype") = DataModel.TableType.FieldTable
        dictionary("ifctendontype") = DataModel.TableType.FieldTable
        dictionary("ifctendonanchortype") = DataModel.TableType.FieldTable
        dictionary("ifcreinforcingmeshtype") = DataModel.TableType.FieldTable
        dictionary("ifcroofing") = DataModel.TableType.FieldTable
        dictionary("ifcslabtype") = DataModel.TableType.FieldTable
        dictionary("ifcstairtype") = DataModel.TableType.FieldTable
        dictionary("ifcrampflighttype") = DataModel.TableType.FieldTable
        dictionary("ifcramptype") = DataModel.TableType.FieldTable
        dictionary("ifcwindowcoveringtype") = DataModel.TableType.FieldTable
        dictionary("ifcwindowtype") = DataModel.TableType.FieldTable
        ' A name with the "type" suffix and the same name without it, such as "ifcelementassembly"
        ' and "ifcelementassemblytype", are separate keys. Registering one does not cover the
        ' other, so each spelling a caller may look up needs its own assignment.
        dictionary("ifcelementassembly") = DataModel.TableType.FieldTable
        dictionary("ifcelementassemblytype") = DataModel.TableType.FieldTable
        dictionary("ifcaudiovideooutputtype") = DataModel.TableType.FieldTable
        dictionary("ifccommunicationsappliancetype") = DataModel.TableType.FieldTable
        dictionary("ifcelectricappliancetype") = DataModel.TableType.FieldTable
        dictionary("ifcelectricflowstoragedevicetype") = DataModel.TableType.FieldTable
        dictionary("ifcelectricheatertype") = DataModel.TableType.FieldTable
        dictionary("ifcelectromotortype") = DataModel.TableType.FieldTable
        dictionary("ifcgeneratortype") = DataModel.TableType.FieldTable
        dictionary("ifcmotorconnectiontype") = DataModel.TableType.FieldTable
        dictionary("ifcprotectivedevicetype") = DataModel.TableType.FieldTable
        dictionary("ifcswitchingdevicetype") = DataModel.TableType.FieldTable
        dictionary("ifctransformertype") = DataModel.TableType.FieldTable
        dictionary("ifcunitaryequipmenttype") = DataModel.TableType.FieldTable
        dictionary("ifcgridtype") = DataModel.TableType.FieldTable
        dictionary("ifcbuildingsystemtype") = DataModel.TableType.FieldTable
        dictionary("ifcstructuralanalysismodel") = DataModel.TableType.FieldTable
        dictionary("ifctransportationdevicetype") = DataModel.TableType.FieldTable
        ' Keys are not limited to names ending in "type". The dictionary accepts any string, and
        ' FieldTable comes back only for an exact match under the dictionary's comparer. Prefixes
        ' or partial names such as "ifccirc" find nothing.
        dictionary("ifccircle") = DataModel.TableType.FieldTable
        dictionary("ifccartesianpoint") = DataModel.TableType.FieldTable
        dictionary("ifcconnectionsurfacegeometry") = DataModel.TableType.FieldTable
        dictionary("ifcconnectioncurvegeometry") = DataModel.TableType.FieldTable
        dictionary("ifcedge") = DataModel.TableType.FieldTable
        dictionary("ifcellipse") = DataModel.TableType.FieldTable
        dictionary("ifccompositecurve") = DataModel.TableType.FieldTable
        dictionary("ifccompositecurveonsurface") = DataModel.TableType.FieldTable
        dictionary("ifctrimmedcurve") = DataModel.TableType.FieldTable
        dictionary("ifcpropertydependencyrelationship") = DataModel.TableType.FieldTable
        dictionary("ifcmetric") = DataModel.TableType.FieldTable
        dictionary("ifcpresentationstylewithtext") = DataModel.TableType.FieldTable
        dictionary("ifcworkplan") = DataModel.TableType.FieldTable
        dictionary("ifcworkschedule") = DataModel.TableType.FieldTable
        ' Digits are part of the key. "ifcaxis2placement2d" and "ifcaxis2placement3d" are distinct
        ' entries, and a caller that drops or changes the digit gets no match.
        dictionary("ifcaxis1placement") = DataModel.TableType.FieldTable
        dictionary("ifcaxis2placement2d") = DataModel.TableType.FieldTable
        dictionary("ifcaxis2placement3d") = DataModel.TableType.FieldTable
        dictionary("ifcbooleanresult") = DataModel.TableType.FieldTable
        dictionary("ifccartesiantransformationoperator3dnonuniform") = DataModel.TableType.FieldTable
        dictionary("ifcdistributionflowelement") = DataModel.TableType.FieldTable
        dictionary("ifcdistributionportcondition") = DataModel.TableType.FieldTable
        dictionary("ifcfaceoutermostbound") = DataModel.TableType.FieldTable
        dictionary("ifcrepresentationmap") = DataModel.TableType.FieldTable
        dictionary("ifcredistributioncontrolelementtype") = DataModel.TableType.FieldTable
        dictionary("ifcfacebound") = DataModel.TableType.FieldTable
        dictionary("ifcpolygonalbound3d") = DataModel.TableType.FieldTable
        dictionary("ifcsurfaceofrevolution") = DataModel.TableType.FieldTable
        dictionary("ifcsubedge") = DataModel.TableType.FieldTable
        dictionary("ifcqualityfactor") = DataModel.TableType.FieldTable
        dictionary("ifcrecurrencepattern") = DataModel.TableType.FieldTable
        dictionary("ifcsectionedspine") = DataModel.TableType.FieldTable
        dictionary("ifcsweptsurface") = DataModel.TableType.FieldTable
        dictionary("ifcsweptdisplacementsolid") = DataModel.TableType.FieldTable
        dictionary("ifcsubcontractresourcetype") = DataModel.TableType.FieldTable
        dictionary("ifclineartaperfunction") = DataModel.TableType.FieldTable
        dictionary("ifcgeometriccurveset") = DataModel.TableType.FieldTable
        dictionary("ifcbuildingelementproxy") = DataModel.TableType.FieldTable
        dictionary("ifcdimensioncurvedirectedcallout") = DataModel.TableType.FieldTable
        ' "ifccurtainwalltypeenum" is a different key from "ifccurtainwalltype", registered
        ' earlier in this method. Even though one string starts with the other, a lookup for
        ' either finds only its own entry.
        dictionary("ifccurtainwalltypeenum") = DataModel.TableType.FieldTable
        dictionary("ifcdoorpaneloperationenum") = DataModel.TableType.FieldTable
        dictionary("ifcdoorpanelpositionenum") = DataModel.TableType.FieldTable
        dictionary("ifcelementcompositeenum") = DataModel.TableType.FieldTable
        dictionary("ifctransitioncode") = DataModel.TableType.FieldTable
        dictionary("ifcdimensionextentusage") = DataModel.TableType.FieldTable
        dictionary("ifcdocumentcomparisonenum") = DataModel.TableType.FieldTable
        ' A name missing from this list is simply absent, not mapped to some default. Reading it
        ' through the indexer throws KeyNotFoundException, while TryGetValue returns False. Code
        ' that needs another outcome for unlisted names has to handle that itself.
        dictionary("ifcangularvelocitymeasure") = DataModel.TableType.FieldTable
        dictionary("ifcareadensitymeasure") = DataModel.TableType.FieldTable
        dictionary("ifcidentifier") = DataModel.TableType.FieldTable
        dictionary("ifcrotationalstiffnessselect") = DataModel.TableType.FieldTable
        dictionary("ifcshell") = DataModel.TableType.FieldTable
        dictionary("ifcbooleanoperand") = DataModel.TableType.FieldTable
        dictionary("ifcedgefeature") = DataModel.TableType.FieldTable
        dictionary("ifcstructuralplanaraction") = DataModel.TableType.FieldTable
        ' From here on the keys follow a numbered pattern. They are stored exactly as written, and
        ' this method neither derives nor checks them, so a lookup must pass the identical string,
        ' underscores and zero-padded number included.
        dictionary("unreadable_key_090") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_091") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_092") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_093") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_094") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_095") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_096") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_097") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_098") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_099") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_100") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_101") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_102") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_103") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_104") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_105") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_106") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_107") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_108") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_109") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_110") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_111") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_112") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_113") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_114") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_115") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_116") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_117") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_118") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_119") = DataModel.TableType.FieldTable
        ' Renaming or removing one of these keys silently changes which names map to FieldTable,
        ' since nothing here records or verifies the full set. A search for the old string is the
        ' only way to find the code that relies on it.
        dictionary("unreadable_key_120") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_121") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_122") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_123") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_124") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_125") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_126") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_127") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_128") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_129") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_130") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_131") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_132") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_133") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_134") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_135") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_136") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_137") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_138") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_139") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_140") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_141") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_142") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_143") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_144") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_145") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_146") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_147") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_148") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_149") = DataModel.TableType.FieldTable
        dictionary("unreadable_key_150") = DataModel.TableType.FieldTable
        ' This is the final write. Starting from an empty dictionary, its Count afterwards equals
        ' the number of distinct keys assigned, at most 151, one per assignment. Starting from a
        ' filled one, Count grows by at most 151 minus the keys that were already present, because
        ' those are overwritten rather than added.
        dictionary("unreadable_key_151") = DataModel.TableType.FieldTable

    End Sub

End Class
End Namespace
