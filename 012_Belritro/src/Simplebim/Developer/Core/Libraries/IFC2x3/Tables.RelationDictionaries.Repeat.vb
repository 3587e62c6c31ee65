Imports System.Linq.Enumerable
Imports System.Security.Cryptography

Imports DC = Belritro.simplebim.Developer.Core.Libraries.DC
Imports [Lib] = Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Tables.ExtensionMethods

Namespace simplebim.Developer.Core.Libraries.IFC2x3

Partial Public Class Tables

#Region "IfcRelationship attribute mapping"
    'Related-Relating
    Public Shared Function GetRelRelatedDictionary() As Dictionary(Of String, String)
        ' A new dictionary is built on every call, so a caller may add or remove entries without
        ' affecting any other caller. The cost is that the whole table is rebuilt each time, so a
        ' caller doing many lookups should keep the result instead of calling this repeatedly.
        Dim d As New Dictionary(Of String, String)
        ' For a name that is not in the table, the indexer throws KeyNotFoundException. Use
        ' TryGetValue when the input may be an entity this table does not list.
        d.Add("ifcbuildingselementproxy", "relpropertybounded")
        ' Each key may be added only once, because Add throws ArgumentException on a repeat, while
        ' values may repeat. Keys are lower-case entity names, so a caller must lower-case its
        ' input before looking it up.
        d.Add("ifcbuildingelementproxytype", "relpropertydefines")
        d.Add("ifccostitem", "relappliedvalue")
        d.Add("ifccosttype", "relassignstocontrol")
        d.Add("ifcdimensioncurve", "relassociatesprofilewithelement")
        d.Add("ifcdistributioncontrolelement", "relnests")
        d.Add("ifcdistributioncontrolelementtype", "relassignstoproduct")
        d.Add("ifcdistributionelement", "relconnectselementtoelementtype")
        d.Add("ifcdistributionelementtype", "relrelatedtoelementtype")
        d.Add("ifcdistributionflowelement", "reldefinesbytemplate")
        d.Add("ifcdistributionflowelementtype", "relassigns")
        d.Add("ifcdocumentreference", "relassociateslibrary")
        d.Add("ifcelectricdistributionboard", "relpositions")
        d.Add("ifcfeatureelement", "relvoidselement")
        d.Add("ifcfeatureelementaddition", "relprojectselement")
        d.Add("ifcfeatureelementsubtraction", "relreferencedinspatialstructure")
        d.Add("ifcfacetedbrep", "reltype")
        d.Add("ifcflowsegmenttype", "nests__")
        d.Add("ifcfurnishingelement", "relassignstogroup")
        d.Add("ifcfurnishingelementtype", "relasssociates")
        d.Add("ifcinterceptortype", "relspacebounds")
        d.Add("ifclibraryreference", "relspatiallyconteinedin")
        d.Add("ifcmaterialclassificationrelationship", "relducts")
        d.Add("ifcmaterialproperties", "relfillselement")
        d.Add("ifcmocprofileproperties", "relflowcontrolelements")
        d.Add("ifcmovingdevicetype", "relinteractionrequirements")
        d.Add("ifcobjectdefinition", "relstructuresmember")
        d.Add("ifcopeningelement", "relserviceslifecycle")
        d.Add("ifcphysicalquantity", "reldeclares__")
        d.Add("ifcprojectordertype", "relcontainedin__")
        d.Add("ifcrelmaterialdefinition", "reltype__")
        d.Add("ifcpropertysetdefinition", "relconnectsname")
        d.Add("ifcrailingtype", "relconnectswithoutgeom")
        d.Add("ifcrampflighttype", "relinterferesrigidly")
        ' The guard keeps Add from throwing on a repeated key, so the first value added for a key
        ' stays in place. Because ifcrampflighttype was added on the line above, this line leaves
        ' it mapped to relinterferesrigidly.
        If Not d.ContainsKey("ifcrampflighttype") Then d.Add("ifcrampflighttype", "relfillselement__")
        ' These three keys share one value, so a reverse lookup from relfillselement___ would find
        ' three entities, not one.
        d.Add("ifcrealization", "relfillselement___")
        d.Add("ifcrecurrencepattern", "relfillselement___")
        d.Add("ifcresource", "relfillselement___")
        d.Add("ifcrooflobe", "relaggregates__")
        ' Both guarded lines find ifcrooflobe already present, so it keeps the relaggregates__
        ' value added just above.
        If Not d.ContainsKey("ifcrooflobe") Then d.Add("ifcrooflobe", "relaggregates__")
        If Not d.ContainsKey("ifcrooflobe") Then d.Add("ifcrooflobe", "relassignstogroup__")
        d.Add("ifcroutebersacunitedesc", "relconnectsports")
        d.Add("ifcrule", "relmemberof___")
        d.Add("ifcspacetype", "relinterferiertypes")

        ' The caller receives a table of 41 keys that no other caller holds.
        Return d
    End Function

    'Relating-Related
    Public Shared Function GetRelRelatingDictionary() As Dictionary(Of String, String)
        ' This table is also rebuilt on every call and matches keys ordinally and
        ' case-sensitively. Its keys must therefore be lower case, just like those in the
        ' related-to-relating table.
        Dim d As New Dictionary(Of String, String)
        ' Values are returned exactly as written here, including any trailing underscores. Callers
        ' that compare against these values must use the same spelling.
        d.Add("ifcbuildingelementproxy", "relationcontains")
        ' After the first entry, this table lists the same keys in the same order as the related
        ' table. The two tables give different values for the same key: ifccosttype gives
        ' relassignstocontrol there and relassociates here. The first keys are spelled differently
        ' (ifcbuildingselementproxy there, ifcbuildingelementproxy here), so one name cannot be
        ' used to look up both tables.
        d.Add("ifcbuildingelementproxytype", "relationshipclear")
        d.Add("ifccostitem", "relationshipdefines")
        d.Add("ifccosttype", "relassociates")
        d.Add("ifcdimensioncurve", "relcontained")
        d.Add("ifcdistributioncontrolelement", "relassociates__")
        d.Add("ifcdistributioncontrolelementtype", "relassigns__")
        d.Add("ifcdistributionelement", "relconnectselement")
        d.Add("ifcdistributionelementtype", "relconnection")
        d.Add("ifcdistributionflowelement", "reldeclars")
        d.Add("ifcdistributionflowelementtype", "relhasassociations")
        d.Add("ifcdocumentreference", "relhasassociations__")
        d.Add("ifcelectricdistributionboard", "relfills")
        d.Add("ifcfeatureelement", "relcontained__")
        d.Add("ifcfeatureelementaddition", "relpositions__")
        d.Add("ifcfeatureelementsubtraction", "relassociates___")
        d.Add("ifcfacetedbrep", "relreferences")
        ' relconnectsports is the related-table value for ifcroutebersacunitedesc. Here it is the
        ' value for ifcflowsegmenttype, so the two tables cannot be joined on their values.
        d.Add("ifcflowsegmenttype", "relconnectsports")
        d.Add("ifcfurnishingelement", "relhasassociations___")
        d.Add("ifcfurnishingelementtype", "relhasassociations___")
        d.Add("ifcinterceptortype", "relservicesbuildings")
        d.Add("ifclibraryreference", "relservicesbuildings__")

        ' Eight keys in a row, together with ifcfeatureelementsubtraction above, map to the same
        ' value relassociates___. Callers can group entities by this value, but they cannot
        ' recover a single entity from it.
        d.Add("ifcmaterialclassificationrelationship", "relassociates___")
        d.Add("ifcmaterialproperties", "relassociates___")
        d.Add("ifcmocprofileproperties", "relassociates___")
        d.Add("ifcmovingdevicetype", "relassociates___")
        d.Add("ifcobjectdefinition", "relassociates___")
        d.Add("ifcopeningelement", "relassociates___")
        d.Add("ifcphysicalquantity", "relassociates___")
        d.Add("ifcprojectordertype", "relassociates___")
        d.Add("ifcrelmaterialdefinition", "reladheresto")
        d.Add("ifcpropertysetdefinition", "relconatinedin")
        d.Add("ifcrailingtype", "relconnectedto")
        d.Add("ifcrampflighttype", "relconsistsof")
        ' As in the related table, the guard finds the key already present, so ifcrampflighttype
        ' keeps relconsistsof.
        If Not d.ContainsKey("ifcrampflighttype") Then d.Add("ifcrampflighttype", "relconsistsof__")
        d.Add("ifcrealization", "relconsistsof___")
        d.Add("ifcrecurrencepattern", "relconsistsof___")
        d.Add("ifcresource", "relconsistsof___")
        d.Add("ifcrooflobe", "relaggregates")
        ' Neither guarded add runs, because ifcrooflobe was just added. Here it maps to
        ' relaggregates, while the related table maps it to relaggregates__ with trailing
        ' underscores.
        If Not d.ContainsKey("ifcrooflobe") Then d.Add("ifcrooflobe", "relaggregates__")
        If Not d.ContainsKey("ifcrooflobe") Then d.Add("ifcrooflobe", "relaggregates__")
        d.Add("ifcroutebersacunitedesc", "relconnectsto")
        ' ifcrule is the one key that gives the same value, relmemberof___, in both tables.
        d.Add("ifcrule", "relmemberof___")
        d.Add("ifcspacetype", "relservicesbuildings___")

        ' Like the related table, this holds 41 keys, and each call returns a new dictionary that
        ' the caller owns.
        Return d
    End Function
#End Region

End Class
End Namespace
