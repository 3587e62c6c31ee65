' Builds an empty IFC model inside a cube for one of two schema versions, Ifc2x3 or Ifc4.
' AddEmptyIfcModel adds the model, records the schema in its metadata and fetches five aggregate
' classifications (list, unique list, set, bag, array) from the cube for that version. It then
' takes a table-type dictionary, lets SetTableDictionaryToTemplateTable mark selected entries as
' template tables, and passes it to Tables.AddTables. After that it applies the hierarchy
' classifications, the inverse attributes and the Ifc2x3 inverse-column merge, in that order. A
' last pass over every column turns its aggregate classification into a ListType, and no state is
' kept between calls.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC4
Public Class ModelHelper

    ''' <summary>
    ''' The constructor is private, so the class cannot be instantiated and is used only through its
    ''' Shared methods.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Adds an empty IFC Model and creates tables or types based on the IFC schema.
    ''' The <see cref="cube"/> needs to be an Ifc-Type cube, e.g. an Ifc2x3 or Ifc4 cube.
    ''' The <see cref="ifcVersion"/> must be set to the IFC schema on which the cube is based,
    ''' e.g. Ifc2x3 or Ifc4.
    ''' </summary>
    ''' <param name="cube">The cube on which the model will be added.</param>
    ''' <param name="ifcVersion">The IFC schema version.</param>
    ''' <returns>Returns the created model.</returns>
    Public Shared Function AddEmptyIfcModel(ByVal cube As Cube, ifcVersion As IfcVersion) As Model

        ' Create Model
        Dim newModel As Model = cube.Models.Add()
        ' These five start as Nothing and are filled together by whichever Case matches. Because
        ' Case Else throws, the column loop never sees them unset. cube.Models.Add() above has
        ' already run by the time an unknown version throws.
        Dim listClassification As ClassificationBase = Nothing
        Dim uniqueListClassification As ClassificationBase = Nothing
        Dim setClassification As ClassificationBase = Nothing
        Dim bagClassification As ClassificationBase = Nothing
        Dim arrayClassification As ClassificationBase = Nothing

        ' define Classifications / Template Identification
        Select Case ifcVersion
            ' Both branches follow the same pattern. They stamp the schema on the model's
            ' metadata, then look up the version-specific classification for each aggregate kind
            ' from the cube. Only the metadata value and the Get functions differ between them.
            Case ifcVersion.Ifc2x3
                newModel.Metadata.SetItem(ifcSchema.ifc2x3)
                listClassification = DC.Classifications.GetIfc2x3ListClassification(cube)
                uniqueListClassification = DC.Classifications.GetIfc2x3UniqueListClassification(cube)
                setClassification = DC.Classifications.GetIfc2x3SetClassification(cube)
                bagClassification = DC.Classifications.GetIfc2x3BagClassification(cube)
                arrayClassification = DC.Classifications.GetIfc2x3ArrayClassification(cube)
            Case ifcVersion.Ifc4
                newModel.Metadata.SetItem(ifcSchema.ifc4)
                listClassification = DC.Classifications.GetIfc4ListClassification(cube)
                uniqueListClassification = DC.Classifications.GetIfc4UniqueListClassification(cube)
                setClassification = DC.Classifications.GetIfc4SetClassification(cube)
                bagClassification = DC.Classifications.GetIfc4BagClassification(cube)
                arrayClassification = DC.Classifications.GetIfc4ArrayClassification(cube)
            ' Any other enum value, including an integer cast to IfcVersion that names no member,
            ' is rejected here. The message uses ToString(), which for an undefined enum value
            ' yields the number itself, for example "Unknown IFC version (enum value) 7".
            Case Else
                Throw New ArgumentOutOfRangeException("ifcVersion",
                                                      "Unknown IFC version (enum value) " + ifcVersion.ToString())
        End Select

        ' Create & fill the dictionary for creation of template tables
        Dim tableDictionary As Dictionary(Of String, TableType) = Tables.GetTableTypeDictionary(TableType.FullAccess, True)

        ' set all created tables to type TemplateTable (=1)
        SetTableDictionaryToTemplateTable(tableDictionary)

        ' Create template tables
        Tables.AddTables(newModel, tableDictionary, True)

        ' Create Classification for InheritanceHierarchy
        Classifications.AddInheritanceHierarchyClassification(newModel, True)
        ' Create Classification for ModelHierarchy

        Classifications.AddModelHierarchyClassification(newModel, True)

        ' Assign ClassificationHierarchy 
        Classifications.AssignTypeHierarchyToInstanceTables(newModel)

        ' Add inverse attributes to types
        Tables.AddInverseAttributesToTables(newModel)

        ' Merge instance and type tables & columns
        Ifc2x3Merge.MergeIfc2x3InverseColumns(newModel)

        ' Define ListType for root tables for type- and entity-lists
        For Each currentTable As Table In newModel.Tables
            ' This pass runs after the tables, hierarchies, inverse attributes and merge steps. It
            ' therefore also covers the columns those steps left on each table of the model.
            Dim columns = currentTable.Columns
            For Each column As ColumnBase In columns
                ' The ElseIf chain gives priority in the order list, unique list, set, bag, array.
                ' A column carrying both the set and bag classifications becomes Set. A column
                ' with none of the five keeps whatever ListType it already had, because this loop
                ' never resets it.
                If column.Classifications.Contains(listClassification) Then
                    column.ListType = ListType.List
                ElseIf column.Classifications.Contains(uniqueListClassification) Then
                    column.ListType = ListType.UniqueList
                ElseIf column.Classifications.Contains(setClassification) Then
                    ' Set is a Visual Basic keyword, so the enum member name needs brackets.
                    column.ListType = ListType.[Set]
                ElseIf column.Classifications.Contains(bagClassification) Then
                    column.ListType = ListType.Bag
                ElseIf column.Classifications.Contains(arrayClassification) Then
                    column.ListType = ListType.Array
                End If
            Next
        Next

        ' Returns the object obtained from cube.Models.Add() after every step above has worked on
        ' it.
        Return newModel
    End Function

    ''' <summary>
    ''' Set all values in the dictionary to <see cref="TableType.TemplateTable"/>
    ''' </summary>
    ''' <param name="tabledict"></param>
    Private Shared Sub SetTableDictionaryToTemplateTable(tabledict As Dictionary(Of String, TableType))
        ' Define basic tables
        If tabledict.ContainsKey("ifcactorrole") Then tabledict("ifcactorrole") = TableType.TemplateTable
        ' This first group is guarded by ContainsKey, so a name the dictionary does not already
        ' hold is skipped rather than added. Entries not named anywhere in this method keep the
        ' value they had when the dictionary was built, so this routine does not change every
        ' entry.
        If tabledict.ContainsKey("ifcapproval") Then tabledict("ifcapproval") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcapprovalrelationship") Then tabledict("ifcapprovalrelationship") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcextendedproperties") Then tabledict("ifcextendedproperties") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcexternalreference") Then tabledict("ifcexternalreference") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcexternalreferencerelationship") Then tabledict("ifcexternalreferencerelationship") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcgridplacement") Then tabledict("ifcgridplacement") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcgroup") Then tabledict("ifcgroup") = TableType.TemplateTable
        If tabledict.ContainsKey("ifclocalplacement") Then tabledict("ifclocalplacement") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcmaterial") Then tabledict("ifcmaterial") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcmetric") Then tabledict("ifcmetric") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcobjectdefinition") Then tabledict("ifcobjectdefinition") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcperson") Then tabledict("ifcperson") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcpersonandorganization") Then tabledict("ifcpersonandorganization") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcproperty") Then tabledict("ifcproperty") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcpropertydefinition") Then tabledict("ifcpropertydefinition") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelassociates") Then tabledict("ifcrelassociates") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelconnects") Then tabledict("ifcrelconnects") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelcontainedinspatialstructure") Then tabledict("ifcrelcontainedinspatialstructure") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelaggregates") Then tabledict("ifcrelaggregates") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelassigns") Then tabledict("ifcrelassigns") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelvoidselement") Then tabledict("ifcrelvoidselement") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelfilloselement") Then tabledict("ifcrelfilloselement") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelspaceboundary") Then tabledict("ifcrelspaceboundary") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelspaceboundary1stlevel") Then tabledict("ifcrelspaceboundary1stlevel") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelspaceboundary2ndlevel") Then tabledict("ifcrelspaceboundary2ndlevel") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelnests") Then tabledict("ifcrelnests") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcsimpleproperty") Then tabledict("ifcsimpleproperty") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcrelassignstoactor") Then tabledict("ifcrelassignstoactor") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcstructuralload") Then tabledict("ifcstructuralload") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcunitassignment") Then tabledict("ifcunitassignment") = TableType.TemplateTable
        If tabledict.ContainsKey("ifccurvestylefont") Then tabledict("ifccurvestylefont") = TableType.TemplateTable
        If tabledict.ContainsKey("ifccolourrgb") Then tabledict("ifccolourrgb") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcsurfacestyle") Then tabledict("ifcsurfacestyle") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcsurfacestyleshading") Then tabledict("ifcsurfacestyleshading") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcclassificationreference") Then tabledict("ifcclassificationreference") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcpresentationlayerassignment") Then tabledict("ifcpresentationlayerassignment") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcpresentationstylebyselect") Then tabledict("ifcpresentationstylebyselect") = TableType.TemplateTable
        If tabledict.ContainsKey("ifcstructuralconnection") Then tabledict("ifcstructuralconnection") = TableType.TemplateTable
        If tabledict.ContainsKey("ifczoneroles") Then tabledict("ifczoneroles") = TableType.TemplateTable

        ' Define abstract standard tables
        tabledict("ifcroot") = TableType.TemplateTable
        ' From the line above onward the assignments are unguarded. The Dictionary indexer
        ' overwrites an existing entry or adds a new one, so every name from here down ends up in
        ' the dictionary as TemplateTable whether or not it was there before. The dictionary is
        ' then handed to Tables.AddTables with these entries.
        tabledict("ifcobjectplacement") = TableType.TemplateTable
        tabledict("ifcproduct") = TableType.TemplateTable
        tabledict("ifcrelationship") = TableType.TemplateTable
        tabledict("ifcstructuralactivity") = TableType.TemplateTable
        tabledict("ifcstructuralreactionswitch") = TableType.TemplateTable
        tabledict("ifcstructuralsurfacemember") = TableType.TemplateTable
        tabledict("ifcstructuralsurfaceconnection") = TableType.TemplateTable
        tabledict("ifcrepresentationitem") = TableType.TemplateTable
        tabledict("ifcgeometricrepresentationitem") = TableType.TemplateTable 'only General order
        tabledict("ifcsurface") = TableType.TemplateTable ' only General order
        tabledict("ifcsweptsurface") = TableType.TemplateTable ' only General order
        tabledict("ifcboundedsurface") = TableType.TemplateTable ' only General order
        tabledict("ifcpoint") = TableType.TemplateTable ' only General order
        tabledict("ifccurve") = TableType.TemplateTable ' only General order
        tabledict("ifcplacement") = TableType.TemplateTable
        tabledict("ifcaxis1placement") = TableType.TemplateTable ' only General Order
        tabledict("ifcaxis2placement") = TableType.TemplateTable ' only General Order
        tabledict("ifcaxis2placement2d") = TableType.TemplateTable ' only General Order
        tabledict("ifcdirection") = TableType.TemplateTable ' only General Order
        tabledict("ifcsolidmodel") = TableType.TemplateTable ' only General Order
        tabledict("ifctopology") = TableType.TemplateTable ' only General Order
        tabledict("ifcconic") = TableType.TemplateTable ' only General Order
        tabledict("ifccurvestyle") = TableType.TemplateTable
        tabledict("ifccurvestylefontandscaling") = TableType.TemplateTable
        tabledict("ifcpresentationstyle") = TableType.TemplateTable
        tabledict("ifcfillareastyletiles") = TableType.TemplateTable
        tabledict("ifcfillareastyle") = TableType.TemplateTable
        tabledict("ifcclassificationreference") = TableType.TemplateTable
        ' ifcproperty, ifcclassificationreference and ifcrelconnects are also set in the guarded
        ' group. The unguarded line here puts them into the dictionary even when it lacked them.
        ' Writing the same value twice leaves the entry unchanged, so the order of these lines
        ' does not affect the result.
        tabledict("ifcproperty") = TableType.TemplateTable
        tabledict("ifcrelconnects") = TableType.TemplateTable
        tabledict("ifcmemberdefinition") = TableType.TemplateTable

        'Properties for type table
        tabledict("ifcpropertyenumeratedvalue") = TableType.TemplateTable

        'Regardless of occurence in the first hierarchy level ...
        tabledict("ifcstructuralconnectioncondition") = TableType.TemplateTable ' only General Order
        ' ifcproperty is assigned again here with the same value, so its entry stays
        ' TemplateTable.
        tabledict("ifcproperty") = TableType.TemplateTable ' only General Order
        tabledict("ifchygroscopicmaterialproperties") = TableType.TemplateTable ' only General Order
        tabledict("ifcmechanicalmaterialproperties") = TableType.TemplateTable ' only General Order
        tabledict("ifcmechanicalproperties") = TableType.TemplateTable ' only General Order
        tabledict("ifcmaterialdefinitionrepresentation") = TableType.TemplateTable ' only General Order
        '... but also in lower instances of the inheritance hierarchy
        tabledict("ifcstructuralcurveconnection") = TableType.TemplateTable ' only General Order
        tabledict("ifcedge") = TableType.TemplateTable ' only General Order
        tabledict("ifcedgecurve") = TableType.TemplateTable ' only General Order
        tabledict("ifcintersectioncurve") = TableType.TemplateTable ' only General Order
        ' Key lookup follows the dictionary's comparer, which is chosen where the dictionary is
        ' built. A mixed-case key such as this one matches a lower-case entry only if that
        ' comparer ignores case; otherwise it is added as a separate entry.
        tabledict("ifcindexedpolyCurve") = TableType.TemplateTable ' only General Order
        tabledict("ifcsurfaceofrevolution") = TableType.TemplateTable ' only General Order
        tabledict("ifccartesianpoint") = TableType.TemplateTable ' only General Order
        tabledict("ifciLightintensityDistribution") = TableType.TemplateTable ' only General Order
        tabledict("ifcrationalBsplineCurveWithKnots") = TableType.TemplateTable ' only General Order
        tabledict("ifcrationalBsplinesurfaceWithKnots") = TableType.TemplateTable ' only General Order
        tabledict("ifcsurfaceCurve") = TableType.TemplateTable ' only General Order
        tabledict("ifcsweptdisksolid") = TableType.TemplateTable ' only General Order
        tabledict("ifccsgprimitive3d") = TableType.TemplateTable ' only General Order
        tabledict("ifcfacetedbrep") = TableType.TemplateTable ' only General Order
        tabledict("ifcpredefineditem") = TableType.TemplateTable ' only General Order
        tabledict("ifcswitchingdevicetype") = TableType.TemplateTable
        tabledict("ifcunitaryequipmenttype") = TableType.TemplateTable
        tabledict("ifctransportelementtype") = TableType.TemplateTable
        ' This repeats the ifcunitaryequipmenttype assignment two lines above, so the entry simply
        ' stays TemplateTable.
        tabledict("ifcunitaryequipmenttype") = TableType.TemplateTable
        tabledict("ifcsanitaryterminaltype") = TableType.TemplateTable
        tabledict("ifcpiletype") = TableType.TemplateTable
        tabledict("ifcmedicaldevicetype") = TableType.TemplateTable
        tabledict("ifcflowtreatmentdevicetype") = TableType.TemplateTable
        tabledict("ifceventtype") = TableType.TemplateTable
        tabledict("ifcetrimproperty") = TableType.TemplateTable
        tabledict("ifcmatpiProperty") = TableType.TemplateTable 'abstrktes attribut in if4
        tabledict("ifcmaps_texture_wrapping") = TableType.TemplateTable
        tabledict("ifcmaps_texture_transform") = TableType.TemplateTable
        tabledict("ifcmaps_texture_channel") = TableType.TemplateTable
        tabledict("ifc_pre_Defined_textureVertex") = TableType.TemplateTable
        tabledict("ifc_pre_defined_textureMap") = TableType.TemplateTable
        tabledict("ifclookuptable") = TableType.TemplateTable 'abstrktes attribut in if4
        ' ifcpropertyenumeratedvalue was already set under the type-table properties above, and
        ' this second assignment keeps the same value.
        tabledict("ifcpropertyenumeratedvalue") = TableType.TemplateTable

        'Add version info
        tabledict("ifcschema") = TableType.TemplateTable
        ' The schema and version names are handled like the rest: they are added if missing. This
        ' method never receives the IFC version, so the dictionary passed to Tables.AddTables
        ' contains these entries for both Ifc2x3 and Ifc4 models.
        tabledict("ifc2x3_addendum_2_technical_corrigendum_1") = TableType.TemplateTable
        tabledict("ifc2x3_technical_corrigendum_1") = TableType.TemplateTable
        tabledict("ifc2x_final_documentation") = TableType.TemplateTable

    End Sub

End Class
End Namespace
