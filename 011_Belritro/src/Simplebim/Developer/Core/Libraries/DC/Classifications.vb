' Looks up semantic classifications in a data cube by fixed string keys and creates them when
' absent, building each missing parent before the child that refers to it. The getters check
' cube.Classifications.Contains first and only call Classifications.Add when the key is missing,
' so repeated calls return the stored entry; the Add...Classification functions skip that check
' and also register model group categories with typed property columns. Keys form colon-separated
' trees, such as a viewport root, one set and ten numbered viewports, or an EXPRESS aggregation
' root, five kinds and their IFC2X3 and IFC4 variants. No fields are used; every result is stored
' in and read from the cube or model passed in.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC
''' <summary>
''' Common functions for managing the dynamic database structure
''' </summary>
Partial Public Class Classifications
    ''' <summary>
    ''' Identification source names; keys created by GetClassification and the Add...Classification
    ''' functions take their source from GetBelritroIdenitificationSource rather than from these
    ''' strings directly.
    ''' </summary>
    Public Const IDENTITY_SOURCE_BELRITRO As String = "Belritro"
    Public Const IDENTITY_SOURCE_ISO As String = "ISO"

    ''' <summary>
    ''' In, out and not-decided-yet markers; GetClassification creates all seven of these as
    ''' top-level entries with no parent, so they are siblings rather than a tree.
    ''' </summary>
    Public Const KEY_SIMPLEBIM_IN As String = "DC:SBIM:IN"
    Public Const KEY_SIMPLEBIM_CONTAINER_IN As String = "DC:SBIM:CONTAINERIN"
    Public Const KEY_SIMPLEBIM_NOGEOMETRY_IN As String = "DC:SBIM:NOGEOMETRYIN"
    Public Const KEY_SIMPLEBIM_OUT As String = "DC:SBIM:OUT"
    Public Const KEY_SIMPLEBIM_CONTAINER_OUT As String = "DC:SBIM:CONTAINEROUT"
    Public Const KEY_SIMPLEBIM_SUBMODEL_OUT As String = "DC:SBIM:SUBMODELOUT"
    Public Const KEY_SIMPLEBIM_NOTDECIDEDYET As String = "DC:SBIM:NDY"
    ''' <summary>
    ''' MODELGROUP is the parent of the three numbered groups: asking GetClassification for
    ''' MODELGROUP2 on a cube without MODELGROUP adds MODELGROUP first and then MODELGROUP2 under
    ''' it, two Adds in one call.
    ''' </summary>
    Public Const KEY_SIMPLEBIM_MODELGROUP As String = "DC:SBIM:MODELGROUP"
    Public Const KEY_SIMPLEBIM_MODELGROUP1 As String = "DC:SBIM:MODELGROUP1"
    Public Const KEY_SIMPLEBIM_MODELGROUP2 As String = "DC:SBIM:MODELGROUP2"
    Public Const KEY_SIMPLEBIM_MODELGROUP3 As String = "DC:SBIM:MODELGROUP3"
    ''' <summary>
    ''' Export keys: GetClassification places EXPORTGEOMETRY and EXPORTACTORGEOMETRY under EXPORT,
    ''' and EXPORTACTORGEOMETRYOPTIMIZED under EXPORTACTORGEOMETRY.
    ''' </summary>
    Public Const KEY_SIMPLEBIM_EXPORT As String = "DC:SBIM:EXPORT"
    Public Const KEY_SIMPLEBIM_EXPORT_GEOMETRY As String = "DC:SBIM:EXPORTGEOMETRY"
    Public Const KEY_SIMPLEBIM_EXPORT_ACTOR_GEOMETRY As String = "DC:SBIM:EXPORTACTORGEOMETRY"
    Public Const KEY_SIMPLEBIM_EXPORT_ACTOR_GEOMETRY_OPTIMIZED As String = "DC:SBIM:EXPORTACTORGEOMETRYOPTIMIZED"

    ''' <summary>
    ''' Viewport keys: ROOT, then SET1 under it, then SET1:1 to SET1:10 under SET1. The suffix after
    ''' the last colon is the viewport number, 1 to 10; an eleventh viewport would need a new
    ''' constant and a new Case in both GetClassification and GetOrAdd3DViewportClassification.
    ''' </summary>
    Public Const KEY_3DVIEWPORTS_ROOT As String = "DC:3D:VIEWPORTS"
    Public Const KEY_3DVIEWPORTS_SET1 As String = "DC:3D:VIEWPORTS:SET1"
    Public Const KEY_3DVIEWPORTS_SET1_1 As String = "DC:3D:VIEWPORTS:SET1:1"
    Public Const KEY_3DVIEWPORTS_SET1_2 As String = "DC:3D:VIEWPORTS:SET1:2"
    Public Const KEY_3DVIEWPORTS_SET1_3 As String = "DC:3D:VIEWPORTS:SET1:3"
    Public Const KEY_3DVIEWPORTS_SET1_4 As String = "DC:3D:VIEWPORTS:SET1:4"
    Public Const KEY_3DVIEWPORTS_SET1_5 As String = "DC:3D:VIEWPORTS:SET1:5"
    Public Const KEY_3DVIEWPORTS_SET1_6 As String = "DC:3D:VIEWPORTS:SET1:6"
    Public Const KEY_3DVIEWPORTS_SET1_7 As String = "DC:3D:VIEWPORTS:SET1:7"
    Public Const KEY_3DVIEWPORTS_SET1_8 As String = "DC:3D:VIEWPORTS:SET1:8"
    Public Const KEY_3DVIEWPORTS_SET1_9 As String = "DC:3D:VIEWPORTS:SET1:9"
    Public Const KEY_3DVIEWPORTS_SET1_10 As String = "DC:3D:VIEWPORTS:SET1:10"

    ''' <summary>
    ''' ALLOWED, REQUIRED and DERIVED are created by GetClassification as unparented entries; the
    ''' same ALLOWED and REQUIRED strings also appear as literals in the Keys list.
    ''' </summary>
    Public Const KEY_ALLOWED As String = "DC:ALLOWED"
    Public Const KEY_REQUIRED As String = "DC:REQUIRED"
    Public Const KEY_DERIVED As String = "DC:DERIVED"
    ''' <summary>
    ''' SCHEMA is the parent of SCHEMA:2X3 and SCHEMA:4, so GetClassification creates it before
    ''' either child; JUMP, FLAT and OBJECTIFIED stand alone with no parent.
    ''' </summary>
    Public Const KEY_IFC_SCHEMA As String = "DC:IFC:SCHEMA"
    Public Const KEY_IFC2X3_SCHEMA As String = "DC:IFC:SCHEMA:2X3"
    Public Const KEY_IFC4_SCHEMA As String = "DC:IFC:SCHEMA:4"
    Public Const KEY_IFC_JUMP As String = "DC:IFC:JUMP"
    Public Const KEY_IFC_FLAT As String = "DC:IFC:FLAT"
    Public Const KEY_IFC_OBJECTIFIED As String = "DC:IFC:OBJECTIFIED"

    ''' <summary>
    ''' DC:TABLETYPE itself has no Case in GetClassification, so that function returns Nothing for
    ''' it unless the cube already holds it; the five table-type keys below are created there
    ''' without a parent.
    ''' </summary>
    Public Const KEY_TABLETYPE As String = "DC:TABLETYPE"
    Public Const KEY_TABLETYPE_ELEMENT As String = "DC:TABLETYPE:ELEMENT"
    Public Const KEY_TABLETYPE_SUBELEMENT As String = "DC:TABLETYPE:SUBELEMENT"
    Public Const KEY_TABLETYPE_TYPE As String = "DC:TABLETYPE:TYPE"
    Public Const KEY_TABLETYPE_CONTAINER As String = "DC:TABLETYPE:CONTAINER"
    Public Const KEY_TABLETYPE_GROUP As String = "DC:TABLETYPE:GROUP"
    ''' <summary>
    ''' KEY_UNITDEFINITION and KEY_DERIVEDTABLE have no Case in GetClassification either, so it only
    ''' returns them when something else has already put them in the cube.
    ''' </summary>
    Public Const KEY_UNITDEFINITION As String = "DC:UNITDEFINITION"

    Public Const KEY_DERIVEDTABLE As String = "DC:DERIVEDTABLE"
    ''' <summary>
    ''' The stored string is DC:FROMTEMPLATE, and the Keys list repeats that same literal.
    ''' </summary>
    Public Const KEY_ADDEDFROMTEMPLATE As String = "DC:FROMTEMPLATE"
    Public Const KEY_MUST_BE_EMPTY As String = "DC:MUSTBEEMPTY"
    Public Const KEY_COLUMN_READONLY As String = "DC:COLREADONLY"

    ''' <summary>
    ''' GetClassification adds this key and KEY_RESOURCE with an empty description string.
    ''' </summary>
    Public Const KEY_EXCLUDED_ACTOR As String = "DC:EXCLUDEDACTOR"

    Public Const KEY_RESOURCE As String = "DC:RESOURCE"

    Public Const KEY_LISTOFLIST As String = "DC:AGGREGATION:LISTOFLIST"

    Public Const TYPEHIERARCHY_ROOT_KEY = "DC:TH"
    Public Const CLASSIFICATIONREFERENCECLASSIFICATION_ROOT_KEY As String = "DC:CRC"
    ''' <summary>
    ''' Composite format for per-item reference keys: {0} receives the uppercased item, so "abc"
    ''' gives DC:C:CRC:ABC.
    ''' </summary>
    Public Const CLASSIFICATIONREFERENCECLASSIFICATION_KEY = "DC:C:CRC:{0}"

    ''' <summary>
    ''' Group-category keys; GetGroupCategoryRootKey returns the root string, and the
    ''' Add...CategoryClassification functions register group categories for classification systems,
    ''' their items, tasks and the three construction keys, while GENERIC and ERRORS only get
    ''' classifications.
    ''' </summary>
    Public Const KEY_GROUP_CATEGORY_ROOT As String = "DC:GROUPS"
    Public Const KEY_GROUP_CATEGORY_GENERIC As String = "DC:GROUPS:GENERIC"
    Public Const KEY_GROUP_CATEGORY_ERRORS As String = "DC:GROUPS:ERRORS"
    Public Const KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEMS As String = "DC:GROUPS:CS"
    Public Const KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEM_ITEMS As String = "DC:GROUPS:CSI"
    Public Const KEY_GROUP_CATEGORY_TASKS As String = "DC:GROUPS:TASKS"
    Public Const KEY_GROUP_CATEGORY_CONSTRUCTION_ASSEMBLIES As String = "DC:GROUPS:CONSTRUCTION:ASSEMBLIES"
    Public Const KEY_GROUP_CATEGORY_CONSTRUCTION_CHILD_COMPONENTS As String = "DC:GROUPS:CONSTRUCTION:CHILDCOMPONENTS"
    Public Const KEY_GROUP_CATEGORY_CONSTRUCTION_COMPONENTS As String = "DC:GROUPS:CONSTRUCTION:COMPONENTS"

    ''' <summary>
    ''' The ISO keys are created by the EXPRESS functions below through an Add overload that takes
    ''' no identification source. Every DC key created in this class passes the Belritro source.
    ''' </summary>
    Public Const EXPRESS_INVERSE_KEY As String = "ISO:EXPRESS:INVERSE"
    ''' <summary>
    ''' The IFC2X3 and IFC4 mandatory keys are children of MANDATORY; their getters create MANDATORY
    ''' first when it is missing.
    ''' </summary>
    Public Const EXPRESS_MANDATORY_KEY As String = "ISO:EXPRESS:MANDATORY"
    Public Const EXPRESS_MANDATORY_IFC2X3_KEY As String = "ISO:EXPRESS:MANDATORY:IFC2X3"
    Public Const EXPRESS_MANDATORY_IFC4_KEY As String = "ISO:EXPRESS:MANDATORY:IFC4"

    ''' <summary>
    ''' Aggregation-type tree: AGGRTYPE is the root, LIST, UNIQUELIST, SET, BAG and ARRAY sit under
    ''' it, and each of those has an IFC2X3 and an IFC4 child, fifteen keys below the root in all.
    ''' </summary>
    Public Const EXPRESS_AGGR_TYPE As String = "ISO:EXPRESS:AGGRTYPE"
    Public Const EXPRESS_AGGR_TYPE_LIST As String = "ISO:EXPRESS:AGGRTYPE:LIST"
    Public Const EXPRESS_AGGR_TYPE_LIST_IFC2X3 As String = "ISO:EXPRESS:AGGRTYPE:LIST:IFC2X3"
    Public Const EXPRESS_AGGR_TYPE_LIST_IFC4 As String = "ISO:EXPRESS:AGGRTYPE:LIST:IFC4"
    Public Const EXPRESS_AGGR_TYPE_UNIQUE_LIST As String = "ISO:EXPRESS:AGGRTYPE:UNIQUELIST"
    Public Const EXPRESS_AGGR_TYPE_UNIQUE_LIST_IFCX3 As String = "ISO:EXPRESS:AGGRTYPE:UNIQUELIST:IFC2X3"
    Public Const EXPRESS_AGGR_TYPE_UNIQUE_LIST_IFC4 As String = "ISO:EXPRESS:AGGRTYPE:UNIQUELIST:IFC4"
    Public Const EXPRESS_AGGR_TYPE_SET As String = "ISO:EXPRESS:AGGRTYPE:SET"
    Public Const EXPRESS_AGGR_TYPE_SET_IFC2X3 As String = "ISO:EXPRESS:AGGRTYPE:SET:IFC2X3"
    Public Const EXPRESS_AGGR_TYPE_SET_IFC4 As String = "ISO:EXPRESS:AGGRTYPE:SET:IFC4"
    Public Const EXPRESS_AGGR_TYPE_BAG As String = "ISO:EXPRESS:AGGRTYPE:BAG"
    Public Const EXPRESS_AGGR_TYPE_BAG_IFC2X3 As String = "ISO:EXPRESS:AGGRTYPE:BAG:IFC2X3"
    Public Const EXPRESS_AGGR_TYPE_BAG_IFC4 As String = "ISO:EXPRESS:AGGRTYPE:BAG:IFC4"
    Public Const EXPRESS_AGGR_TYPE_ARRAY As String = "ISO:EXPRESS:AGGRTYPE:ARRAY"
    Public Const EXPRESS_AGGR_TYPE_ARRAY_IFC2X3 As String = "ISO:EXPRESS:AGGRTYPE:ARRAY:IFC2X3"
    Public Const EXPRESS_AGGR_TYPE_ARRAY_IFC4 As String = "ISO:EXPRESS:AGGRTYPE:ARRAY:IFC4"

    ''' <summary>
    ''' Private constructor: code outside the class cannot create an instance, so members are
    ''' reached through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a table key by plain substitution: tableName "Wall" gives DC:TABLE:Wall. Case is kept
    ''' as passed, unlike GetClassificationReferenceClassificationKey, and a Nothing name formats as
    ''' an empty string, giving DC:TABLE:.
    ''' </summary>
    Public Shared Function GetBelritroTableKey(tableName As String) As String
        Return String.Format("DC:TABLE:{0}", tableName)
    End Function

    ''' <summary>
    ''' Column keys nest under the table key: ("Wall", "Height") gives DC:TABLE:Wall:COLUMN:Height,
    ''' so GetBelritroTableKey("Wall") is its prefix. Colons inside either name are not escaped, so
    ''' ("A:COLUMN:B", "C") and ("A", "B:COLUMN:C") both give DC:TABLE:A:COLUMN:B:COLUMN:C.
    ''' </summary>
    Public Shared Function GetBelritroColumnKey(tableName As String, columnName As String) As String
        Return String.Format("DC:TABLE:{0}:COLUMN:{1}", tableName, columnName)
    End Function

    ''' <summary>
    ''' Builds a new list on every read, so a caller can change the returned list without affecting
    ''' later reads. It holds 40 keys, 35 literal strings, some equal to constants above, followed
    ''' by five group-category constants, and it is fixed: no cube is consulted.
    ''' </summary>
    Public Shared ReadOnly Property Keys As List(Of String)
        Get
            Dim l As New List(Of String)
            l.Add("DC:ACTOR")
            l.Add("DC:ACTORGROUP")
            l.Add("DC:ALLOWED")
            l.Add("DC:EMPTIABLE")
            l.Add("DC:ENUMERATION")
            l.Add("DC:FROMTEMPLATE")
            l.Add("DC:ERRORKINDS")
            l.Add("DC:IDENTITYDOMAIN")
            l.Add("DC:IDENTITYSOURCE")
            l.Add("DC:IFC:COMPONENT")
            l.Add("DC:IFC:COMPONENTS")
            l.Add("DC:IFC:ENTITY")
            l.Add("DC:IFC:SCHEMA")
            l.Add("DC:IFC:SCHEMA:2X3")
            l.Add("DC:IFC:SCHEMA:4")
            l.Add("DC:INVERSE")
            l.Add("DC:NROFSETS")
            l.Add("DC:ORDER")
            l.Add("DC:ORIGIN")
            l.Add("DC:PROTECTED")
            l.Add("DC:REQUIRED")
            l.Add("DC:RESOURCE")
            l.Add("DC:ROOMCATEGORY")
            l.Add("DC:ROOMVOLUMECATEGORY")
            l.Add("DC:SPACE")
            l.Add("DC:DISCIPLINE")
            l.Add("DC:DISCIPLINE:CONTRACTOR")
            l.Add("DC:DISCIPLINE:HVAC")
            l.Add("DC:DISCIPLINE:ARCHITECTURE")
            l.Add("DC:DISCIPLINE:STRUCTUAL")
            l.Add("DC:DISCIPLINE:ELECTRICAL")
            l.Add("DC:DISCIPLINE:PLUMMING")
            l.Add("DC:DISCIPLINE:FIRESECURITY")
            l.Add("DC:DISCIPLINE:TELECOMMUNICATION")
            l.Add("DC:DISCIPLINE:URBANPLANNING")
            l.Add(KEY_GROUP_CATEGORY_GENERIC)
            l.Add(KEY_GROUP_CATEGORY_ERRORS)
            l.Add(KEY_GROUP_CATEGORY_TASKS)
            l.Add(KEY_GROUP_CATEGORY_CONSTRUCTION_ASSEMBLIES)
            l.Add(KEY_GROUP_CATEGORY_CONSTRUCTION_COMPONENTS)

            Return l
        End Get
    End Property

    ''' <summary>
    ''' Alias for GetClassification with the same lookup-or-create behaviour, reached through the
    ''' model's Cube.
    ''' </summary>
    Public Shared Function GetClassificationIdentity(key As String, model As DataCube.DataModel.Model) As SemanticClassification
        Return GetClassification(key, model.Cube)
    End Function
    ''' <summary>
    ''' Cube alias for GetClassification; it adds nothing beyond forwarding key and cube.
    ''' </summary>
    Public Shared Function GetClassificationIdentity(key As String, cube As DataCube.Cube) As SemanticClassification
        Return GetClassification(key, cube)
    End Function

    ''' <summary>
    ''' Forwards model.Cube, so model must not be Nothing or the property access throws
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Function GetClassification(key As String, model As DataCube.DataModel.Model) As SemanticClassification
        Return GetClassification(key, model.Cube)
    End Function

    ''' <summary>
    ''' Returns the stored classification if the key exists; otherwise creates it for the keys
    ''' listed below and returns the new entry, and any other key returns Nothing with the cube
    ''' unchanged. Because Contains is checked first, a key already in the cube comes back as
    ''' stored, whatever name, description or parent it was created with elsewhere.
    ''' </summary>
    Public Shared Function GetClassification(key As String, cube As DataCube.Cube) As SemanticClassification
        If cube.Classifications.Contains(key) Then
            Return cube.Classifications(key)
        End If

        ' Each Case passes key itself to Add, so the stored key equals the requested one. Where a
        ' parent is needed it is fetched by a recursive GetClassification or
        ' GetOrAdd3DViewportClassification call inside the argument list, so the parent exists
        ' before Add runs for the child.
        Select Case key
            Case KEY_ALLOWED
                Return cube.Classifications.Add(key, "Allowed", "Classification, which define allowed relations.", GetBelritroIdenitificationSource(cube))
            Case KEY_REQUIRED
                Return cube.Classifications.Add(key, "Required", "Classification, which define required relations.", GetBelritroIdenitificationSource(cube))
            Case KEY_DERIVED
                Return cube.Classifications.Add(key, "Derived", "Classification, which define derived relations.", GetBelritroIdenitificationSource(cube))
            Case KEY_ADDEDFROMTEMPLATE
                Return cube.Classifications.Add(key, "Added From Template", "Item added from a template.", GetBelritroIdenitificationSource(cube))
            Case KEY_MUST_BE_EMPTY
                Return cube.Classifications.Add(key, "Must be empty", "Property, which shall be empty. It means, it should has no value. For example can be entities and list of lists.", GetBelritroIdenitificationSource(cube))
            Case KEY_COLUMN_READONLY
                Return cube.Classifications.Add(key, "Column is read-only", "Read-only column.", GetBelritroIdenitificationSource(cube))
            Case KEY_EXCLUDED_ACTOR
                Return cube.Classifications.Add(key, "Excluded (Filtered) Actor", "", GetBelritroIdenitificationSource(cube))

            Case KEY_TABLETYPE_ELEMENT
                Return cube.Classifications.Add(key, "Element table", "Table defining element.", GetBelritroIdenitificationSource(cube))
            Case KEY_TABLETYPE_SUBELEMENT
                Return cube.Classifications.Add(key, "Sub-element table", "Table, which define sub-element items. It can be act like a block of table or child table.", GetBelritroIdenitificationSource(cube))
            Case KEY_TABLETYPE_TYPE
                Return cube.Classifications.Add(key, "Type table", "Table, which define type item.", GetBelritroIdenitificationSource(cube))
            Case KEY_TABLETYPE_CONTAINER
                Return cube.Classifications.Add(key, "Container table", "Table, which define container item.", GetBelritroIdenitificationSource(cube))
            Case KEY_TABLETYPE_GROUP
                Return cube.Classifications.Add(key, "Grouping table", "Table, which define group item.", GetBelritroIdenitificationSource(cube))

            Case KEY_IFC_SCHEMA
                Return cube.Classifications.Add(key, "IFC Schemas", "Classification for IFC schemas.", GetBelritroIdenitificationSource(cube))
            Case KEY_IFC2X3_SCHEMA
                ' Example on an empty cube: asking for DC:IFC:SCHEMA:2X3 reaches this Case, the
                ' nested call creates DC:IFC:SCHEMA with no parent, and then DC:IFC:SCHEMA:2X3 is
                ' added under it. A later call for DC:IFC:SCHEMA:4 finds the parent through
                ' Contains and adds only its own key.
                Return cube.Classifications.Add(key, "IFC 2X3", "Classification for IFC 2X3 schema.", GetBelritroIdenitificationSource(cube), GetClassification(KEY_IFC_SCHEMA, cube))
            Case KEY_IFC4_SCHEMA
                Return cube.Classifications.Add(key, "IFC 4", "Classification for IFC 4 schema.", GetBelritroIdenitificationSource(cube), GetClassification(KEY_IFC_SCHEMA, cube))
            Case KEY_IFC_JUMP
                Return cube.Classifications.Add(key, "Jump", "'Classification for IFC attributes, which jumped between entities.", GetBelritroIdenitificationSource(cube))
            Case KEY_IFC_FLAT
                Return cube.Classifications.Add(key, "Flat", "Classification for IFC attributes, which have no hierarchy. These properties has no components.", GetBelritroIdenitificationSource(cube))
            Case KEY_IFC_OBJECTIFIED
                Return cube.Classifications.Add(key, "Objectified", "Classification for objectified entities and classifications.", GetBelritroIdenitificationSource(cube))

            Case KEY_SIMPLEBIM_IN
                Return cube.Classifications.Add(key, "Simplebim In", "Classification, which define the geometry of interest.", GetBelritroIdenitificationSource(cube))
            Case KEY_SIMPLEBIM_CONTAINER_IN
                Return cube.Classifications.Add(key, "Simplebim Container In", "Classification, which define a geometry containers of interest.", GetBelritroIdenitificationSource(cube))
            Case KEY_SIMPLEBIM_NOGEOMETRY_IN
                Return cube.Classifications.Add(key, "Simplebim No geometry In", "Classification, which define a geometry items without geometry of interest. In the graph these items has an edge, or connected items in the graph.", GetBelritroIdenitificationSource(cube))
            Case KEY_SIMPLEBIM_OUT
                Return cube.Classifications.Add(key, "Simplebim Out", "Classification, which exclude the geometry of interest.", GetBelritroIdenitificationSource(cube))
            Case KEY_SIMPLEBIM_CONTAINER_OUT
                Return cube.Classifications.Add(key, "Simplebim Container Out", "Classification, which exclude the container geometry of interest.", GetBelritroIdenitificationSource(cube))
            Case KEY_SIMPLEBIM_SUBMODEL_OUT
                Return cube.Classifications.Add(key, "Simplebim Submodel Out", "Classification, which exclude the submodel container geometry of interest.", GetBelritroIdenitificationSource(cube))
            Case KEY_SIMPLEBIM_NOTDECIDEDYET
                Return cube.Classifications.Add(key, "Simplebim NDY", "Classification, which define the unknown geometry of interest.", GetBelritroIdenitificationSource(cube))

            Case KEY_SIMPLEBIM_MODELGROUP
                Return cube.Classifications.Add(key, "Simplebim Modelgroups", "Classification, which division to modelgroups.", GetBelritroIdenitificationSource(cube))
            Case KEY_SIMPLEBIM_MODELGROUP1
                ' The numbered model groups all recurse to MODELGROUP, so only the first of them
                ' asked for on a fresh cube creates the parent.
                Return cube.Classifications.Add(key, "Simplebim Modelgroup1", "Classification, which division to modelgroup1.", GetBelritroIdenitificationSource(cube), GetClassification(KEY_SIMPLEBIM_MODELGROUP, cube))
            Case KEY_SIMPLEBIM_MODELGROUP2
                Return cube.Classifications.Add(key, "Simplebim Modelgroup2", "Classification, which division to modelgroup2.", GetBelritroIdenitificationSource(cube), GetClassification(KEY_SIMPLEBIM_MODELGROUP, cube))
            Case KEY_SIMPLEBIM_MODELGROUP3
                Return cube.Classifications.Add(key, "Simplebim Modelgroup3", "Classification, which division to modelgroup3.", GetBelritroIdenitificationSource(cube), GetClassification(KEY_SIMPLEBIM_MODELGROUP, cube))

            Case KEY_SIMPLEBIM_EXPORT
                ' EXPORT is a tree root and is added with True rather than a parent
                ' classification, selecting the Boolean Add overload.
                Return cube.Classifications.Add(key, "Simplebim Export", "Classification, which define the export behavior.", GetBelritroIdenitificationSource(cube), True)
            Case KEY_SIMPLEBIM_EXPORT_GEOMETRY
                Return cube.Classifications.Add(key, "Simplebim Export Geometry", "Classification, which define the export behavior of geometry.", GetBelritroIdenitificationSource(cube), GetClassification(KEY_SIMPLEBIM_EXPORT, cube))
            Case KEY_SIMPLEBIM_EXPORT_ACTOR_GEOMETRY
                Return cube.Classifications.Add(key, "Simplebim Export Actor Geometry", "Classification, which define the export behavior of actor geometry.", GetBelritroIdenitificationSource(cube), GetClassification(KEY_SIMPLEBIM_EXPORT, cube))
            Case KEY_SIMPLEBIM_EXPORT_ACTOR_GEOMETRY_OPTIMIZED
                ' Two levels of recursion: on an empty cube this Case creates EXPORT, then
                ' EXPORTACTORGEOMETRY under it, then the optimized key under that, three Adds for
                ' one request.
                Return cube.Classifications.Add(key, "Simplebim Export Actor Geometry Optimized", "Classification, which define the optimized export behavior of actor geometry.", GetBelritroIdenitificationSource(cube), GetClassification(KEY_SIMPLEBIM_EXPORT_ACTOR_GEOMETRY, cube))

            Case KEY_3DVIEWPORTS_SET1
                ' SET1 takes its parent from GetOrAdd3DViewportClassification, since this Select
                ' has no Case for the viewport root. The names and descriptions written here for
                ' SET1 and its ten children differ from those GetOrAdd3DViewportClassification
                ' writes, so the stored text depends on which function created the entry first;
                ' after that, Contains returns the existing entry from either.
                Return cube.Classifications.Add(key, "3D Viewport Set 1", "Classification, which groups instances by related 3D viewport location without overlaping. Default threshold is 2.5 meters", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_ROOT, cube))
            Case KEY_3DVIEWPORTS_SET1_1
                ' Example on an empty cube: SET1:1 here calls GetClassification for SET1, which
                ' calls GetOrAdd3DViewportClassification for ROOT; three entries are added, ROOT
                ' first and SET1:1 last.
                Return cube.Classifications.Add(key, "3D Viewport Set 1:1", "Classification associate with the 1st 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_2
                Return cube.Classifications.Add(key, "3D Viewport Set 1:2", "Classification associate with the 2nd 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_3
                Return cube.Classifications.Add(key, "3D Viewport Set 1:3", "Classification associate with the 3rd 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_4
                Return cube.Classifications.Add(key, "3D Viewport Set 1:4", "Classification associate with the 4th 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_5
                Return cube.Classifications.Add(key, "3D Viewport Set 1:5", "Classification associate with the 5th 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_6
                Return cube.Classifications.Add(key, "3D Viewport Set 1:6", "Classification associate with the 6th 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_7
                Return cube.Classifications.Add(key, "3D Viewport Set 1:7", "Classification associate with the 7th 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_8
                Return cube.Classifications.Add(key, "3D Viewport Set 1:8", "Classification associate with the 8th 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_9
                Return cube.Classifications.Add(key, "3D Viewport Set 1:9", "Classification associate with the 9th 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_10
                Return cube.Classifications.Add(key, "3D Viewport Set 1:10", "Classification associate with the 10th 3D Viewport in 3D viewports set1", GetBelritroIdenitificationSource(cube), GetClassification(KEY_3DVIEWPORTS_SET1, cube))

            Case KEY_RESOURCE
                ' RESOURCE and LISTOFLIST pass False where roots such as EXPORT pass True; both
                ' values select the Boolean Add overload instead of a parent.
                Return cube.Classifications.Add(key, "Cube Resource", "", GetBelritroIdenitificationSource(cube), False)

            Case KEY_LISTOFLIST
                Return cube.Classifications.Add(key, "List of List", "Classification, which define the column, which behaves as the list of lists combination.", GetBelritroIdenitificationSource(cube), False)

            Case KEY_GROUP_CATEGORY_GENERIC
                ' GENERIC is added here as a root with True, while AddGroupCategoryClassification
                ' adds the same key under the group-category classification, so its parent depends
                ' on which path creates it first.
                Return cube.Classifications.Add(key, "Generic Classifications", "Classification for generic classifications.", GetBelritroIdenitificationSource(cube), True)
            Case KEY_GROUP_CATEGORY_ERRORS
                ' The group-category Cases take their parent from
                ' GetGroupCategoryClassification(cube), evaluated as an argument, so that parent
                ' is obtained before the child's Add.
                Return cube.Classifications.Add(key, "Errors", "Classification for errors.", GetBelritroIdenitificationSource(cube), GetGroupCategoryClassification(cube))
            Case KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEMS
                Return cube.Classifications.Add(key, "Classifications", "Classification for classifications.", GetBelritroIdenitificationSource(cube), GetGroupCategoryClassification(cube))
            Case KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEM_ITEMS
                Return cube.Classifications.Add(key, "Classification Items", "Classification for classification items.", GetBelritroIdenitificationSource(cube), GetGroupCategoryClassification(cube))
            Case KEY_GROUP_CATEGORY_TASKS
                ' TASKS is added here with no parent argument, whereas
                ' AddTaskCategoryClassification adds the same key under the group-category
                ' classification and also registers its group category.
                Return cube.Classifications.Add(key, "Tasks", "Classification for tasks.", GetBelritroIdenitificationSource(cube))
            Case KEY_GROUP_CATEGORY_CONSTRUCTION_ASSEMBLIES
                Return cube.Classifications.Add(key, "Construction Assemblies", "Classification for construction assemblies.", GetBelritroIdenitificationSource(cube), GetGroupCategoryClassification(cube))
            Case KEY_GROUP_CATEGORY_CONSTRUCTION_COMPONENTS
                Return cube.Classifications.Add(key, "Construction Components", "Classification for construction components.", GetBelritroIdenitificationSource(cube), GetGroupCategoryClassification(cube))
            Case KEY_GROUP_CATEGORY_CONSTRUCTION_CHILD_COMPONENTS
                Return cube.Classifications.Add(key, "Construction Child Components", "Classification for construction child components.", GetBelritroIdenitificationSource(cube), GetGroupCategoryClassification(cube))

            ' Keys with no Case, such as DC:TABLETYPE, DC:3D:VIEWPORTS or any DC:TABLE:... key,
            ' come back as Nothing; using the result without a check then throws
            ' NullReferenceException.
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Returns DC:TH, the key AddTypeHierarchyClassification creates.
    ''' </summary>
    Public Shared Function GetTypeHierarchyRootKey() As String
        Return TYPEHIERARCHY_ROOT_KEY
    End Function

    ''' <summary>
    ''' Adds DC:TH as a root with True in place of a parent. There is no Contains check, so a second
    ''' call hands an existing key to Classifications.Add and the result depends on how Add treats
    ''' it.
    ''' </summary>
    Public Shared Function AddTypeHierarchyClassification(model As DataCube.DataModel.Model) As SemanticClassification
        Return model.Cube.Classifications.Add(GetTypeHierarchyRootKey, "TypeHierachy", "Classification for type hierarchy", GetBelritroIdenitificationSource(model), True)
    End Function

    ''' <summary>
    ''' Returns DC:GROUPS, the string that prefixes every group-category constant above.
    ''' </summary>
    Public Shared Function GetGroupCategoryRootKey() As String
        Return KEY_GROUP_CATEGORY_ROOT
    End Function
    ''' <summary>
    ''' Model overload used by the Add...CategoryClassification functions; it forwards model.Cube to
    ''' the cube overload.
    ''' </summary>
    Private Shared Function GetGroupCategoryClassification(model As DataCube.DataModel.Model) As SemanticClassification
        Return GetGroupCategoryClassification(model.Cube)
    End Function

    ''' <summary>
    ''' Creates four categories under the group-category classification: GENERIC and ERRORS as
    ''' classifications only, and classification systems and their items also as model group
    ''' categories with string columns. With no Contains checks, running it on a model that already
    ''' holds these keys passes existing keys to Classifications.Add and model.GroupCategories.Add.
    ''' </summary>
    Public Shared Function AddGroupCategoryClassification(model As Model) As SemanticClassification
        Dim groupCategoryClassification As ClassificationBase = Nothing

        ' The parent is obtained once and reused by every child Add below, so all four children
        ' share the same parent object.
        groupCategoryClassification = GetGroupCategoryClassification(model)

        model.Cube.Classifications.Add(KEY_GROUP_CATEGORY_GENERIC, "Generic Classifications", "Classification for generic classifications.", GetBelritroIdenitificationSource(model.Cube), groupCategoryClassification)

        model.Cube.Classifications.Add(KEY_GROUP_CATEGORY_ERRORS, "Errors", "Classification for errors.", GetBelritroIdenitificationSource(model.Cube), groupCategoryClassification)

        Dim classificationSystemsClassification = model.Cube.Classifications.Add(KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEMS, "Classifications", "Classification for classifications.", GetBelritroIdenitificationSource(model.Cube), groupCategoryClassification)
        ' GroupCategories.Add ties a group category to the new classification; its Properties then
        ' get columns whose identities come from Identities.GetIdentity for the same cube.
        Dim classificationSystemsGroupCategory = model.GroupCategories.Add(classificationSystemsClassification)
        ' Five of these columns use Distinct aggregation; the last, the type-indicator column,
        ' uses Concatenate.
        classificationSystemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNamePresentationIdentity, model.Cube), ColumnType.String, AggregationType.Distinct)
        classificationSystemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNamePresented, model.Cube), ColumnType.String, AggregationType.Distinct)
        classificationSystemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameFilePath, model.Cube), ColumnType.String, AggregationType.Distinct)
        classificationSystemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNamePresentationSource, model.Cube), ColumnType.String, AggregationType.Distinct)
        classificationSystemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNamePresentationPackage, model.Cube), ColumnType.String, AggregationType.Distinct)
        classificationSystemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameTypeIndicator, model.Cube), ColumnType.String, AggregationType.Concatenate)

        ' Classification items get the same first five string columns as classification systems,
        ' in the same order, but no type-indicator column.
        Dim classificationSystemItemsClassification = model.Cube.Classifications.Add(KEY_GROUP_CATEGORY_CLASSIFICATION_SYSTEM_ITEMS, "Classification Items", "Classification for classification items.", GetBelritroIdenitificationSource(model.Cube), groupCategoryClassification)
        Dim classificationSystemItemsGroupCategory = model.GroupCategories.Add(classificationSystemItemsClassification)
        classificationSystemItemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNamePresentationIdentity, model.Cube), ColumnType.String, AggregationType.Distinct)
        classificationSystemItemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNamePresented, model.Cube), ColumnType.String, AggregationType.Distinct)
        classificationSystemItemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameFilePath, model.Cube), ColumnType.String, AggregationType.Distinct)
        classificationSystemItemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNamePresentationSource, model.Cube), ColumnType.String, AggregationType.Distinct)
        classificationSystemItemsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNamePresentationPackage, model.Cube), ColumnType.String, AggregationType.Distinct)

        ' Returns the shared parent rather than any child, so callers wanting the systems or items
        ' classifications look them up by key.
        Return groupCategoryClassification
    End Function
    ''' <summary>
    ''' Adds TASKS under the group-category classification, registers its group category with Date
    ''' columns for start and end time, and returns the tasks classification itself, unlike
    ''' AddGroupCategoryClassification, which returns the parent.
    ''' </summary>
    Public Shared Function AddTaskCategoryClassification(model As DataCube.DataModel.Model) As SemanticClassification
        Dim groupCategoryClassification As ClassificationBase = Nothing

        groupCategoryClassification = GetGroupCategoryClassification(model)

        Dim tasksClassification = model.Cube.Classifications.Add(KEY_GROUP_CATEGORY_TASKS, "Tasks", "Classification for tasks.", GetBelritroIdenitificationSource(model.Cube), groupCategoryClassification)
        Dim taskGroupCategory = model.GroupCategories.Add(tasksClassification)

        taskGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameStartTime, model.Cube), ColumnType.Date, AggregationType.Distinct)
        taskGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameEndTime, model.Cube), ColumnType.Date, AggregationType.Distinct)

        Return tasksClassification
    End Function

    ''' <summary>
    ''' Adds construction assemblies under the group-category classification with four Distinct
    ''' columns, Guid, Name and Unit as strings and Quantity as Double, and returns the new child
    ''' classification.
    ''' </summary>
    Public Shared Function AddConstructionAssemblyCategoryClassification(model As DataCube.DataModel.Model) As SemanticClassification
        Dim groupCategoryClassification As ClassificationBase = Nothing

        groupCategoryClassification = GetGroupCategoryClassification(model)

        Dim constructionAssembliesGroupCategoryClassification = model.Cube.Classifications.Add(KEY_GROUP_CATEGORY_CONSTRUCTION_ASSEMBLIES, "Construction Assemblies", "Classification for construction assemblies.", GetBelritroIdenitificationSource(model.Cube), groupCategoryClassification)
        Dim constructionAssembliesGroupCategory = model.GroupCategories.Add(constructionAssembliesGroupCategoryClassification)
        constructionAssembliesGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameGuid, model.Cube), ColumnType.String, AggregationType.Distinct)
        constructionAssembliesGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameName, model.Cube), ColumnType.String, AggregationType.Distinct)
        ' Quantity is the only numeric column; the components and child-components functions
        ' repeat this same column set.
        constructionAssembliesGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameQuantity, model.Cube), ColumnType.Double, AggregationType.Distinct)
        constructionAssembliesGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameUnit, model.Cube), ColumnType.String, AggregationType.Distinct)

        Return constructionAssembliesGroupCategoryClassification
    End Function

    ''' <summary>
    ''' Same shape as the assemblies function with the components key; the four columns match
    ''' exactly, so the two categories differ only by their classification.
    ''' </summary>
    Public Shared Function AddConstructionComponentCategoryClassification(model As DataCube.DataModel.Model) As SemanticClassification
        Dim groupCategoryClassification As ClassificationBase = Nothing

        groupCategoryClassification = GetGroupCategoryClassification(model)

        Dim constructionComponentsGroupCategoryClassification = model.Cube.Classifications.Add(KEY_GROUP_CATEGORY_CONSTRUCTION_COMPONENTS, "Construction Components", "Classification for construction components.", GetBelritroIdenitificationSource(model.Cube), groupCategoryClassification)
        Dim constructionComponentsGroupCategory = model.GroupCategories.Add(constructionComponentsGroupCategoryClassification)
        constructionComponentsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameGuid, model.Cube), ColumnType.String, AggregationType.Distinct)
        constructionComponentsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameName, model.Cube), ColumnType.String, AggregationType.Distinct)
        constructionComponentsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameQuantity, model.Cube), ColumnType.Double, AggregationType.Distinct)
        constructionComponentsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameUnit, model.Cube), ColumnType.String, AggregationType.Distinct)

        Return constructionComponentsGroupCategoryClassification
    End Function
    ''' <summary>
    ''' Like the components function but adds a ParentGuid column first, giving five columns, with
    ''' ParentGuid ahead of Guid in the Properties order.
    ''' </summary>
    Public Shared Function AddConstructionChildComponentCategoryClassification(model As Model) As SemanticClassification
        Dim groupCategoryClassification As ClassificationBase = Nothing

        groupCategoryClassification = GetGroupCategoryClassification(model)

        Dim constructionChildComponentsGroupCategoryClassification = model.Cube.Classifications.Add(KEY_GROUP_CATEGORY_CONSTRUCTION_CHILD_COMPONENTS, "Construction Child Components", "Classification for construction child components.", GetBelritroIdenitificationSource(model.Cube), groupCategoryClassification)
        Dim constructionChildComponentsGroupCategory = model.GroupCategories.Add(constructionChildComponentsGroupCategoryClassification)
        constructionChildComponentsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameParentGuid, model.Cube), ColumnType.String, AggregationType.Distinct)
        constructionChildComponentsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameGuid, model.Cube), ColumnType.String, AggregationType.Distinct)
        constructionChildComponentsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameName, model.Cube), ColumnType.String, AggregationType.Distinct)
        constructionChildComponentsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameQuantity, model.Cube), ColumnType.Double, AggregationType.Distinct)
        constructionChildComponentsGroupCategory.Properties.Add(Identities.GetIdentity(Identities.ColumnNameUnit, model.Cube), ColumnType.String, AggregationType.Distinct)

        Return constructionChildComponentsGroupCategoryClassification
    End Function

    ''' <summary>
    ''' Ensures all ten set-1 viewports exist. On an empty cube the first call also creates ROOT and
    ''' SET1 through recursion, so the whole call adds twelve entries and the other nine calls find
    ''' SET1 present; a second run adds nothing, since every key passes the Contains check.
    ''' </summary>
    Public Shared Sub Add3DBucketsClassifications(cube As DataCube.Cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_1, cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_2, cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_3, cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_4, cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_5, cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_6, cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_7, cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_8, cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_9, cube)
        GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1_10, cube)
    End Sub

    ''' <summary>
    ''' Lookup-or-create limited to viewport keys: ROOT is added with True, SET1 under ROOT, and
    ''' SET1:1 to SET1:10 under SET1, each parent fetched recursively first. Because Contains is
    ''' checked before the Select, any key already in the cube is returned even if it is not a
    ''' viewport key, while an absent non-viewport key returns Nothing.
    ''' </summary>
    Public Shared Function GetOrAdd3DViewportClassification(key As String, cube As DataCube.Cube) As SemanticClassification
        If cube.Classifications.Contains(key) Then
            Return cube.Classifications(key)
        End If

        Select Case key
            Case KEY_3DVIEWPORTS_ROOT
                Return cube.Classifications.Add(key, "3D Viewports", "Classification root for 3D viewports.", GetBelritroIdenitificationSource(cube), True)
            Case KEY_3DVIEWPORTS_SET1
                ' Example: SET1:5 on an empty cube recurses to SET1, which recurses to ROOT; ROOT
                ' is added, then SET1, then SET1:5.
                Return cube.Classifications.Add(key, "3D Viewport Set 1", "Classification set for 1st 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_ROOT, cube))
            Case KEY_3DVIEWPORTS_SET1_1
                Return cube.Classifications.Add(key, "3D Viewport Set 1:1", "1st 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_2
                Return cube.Classifications.Add(key, "3D Viewport Set 1:2", "2nd 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_3
                Return cube.Classifications.Add(key, "3D Viewport Set 1:3", "3rd 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_4
                Return cube.Classifications.Add(key, "3D Viewport Set 1:4", "4th 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_5
                Return cube.Classifications.Add(key, "3D Viewport Set 1:5", "5th 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_6
                Return cube.Classifications.Add(key, "3D Viewport Set 1:6", "6th 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_7
                Return cube.Classifications.Add(key, "3D Viewport Set 1:7", "7th 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_8
                Return cube.Classifications.Add(key, "3D Viewport Set 1:8", "8th 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_9
                Return cube.Classifications.Add(key, "3D Viewport Set 1:9", "9th 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))
            Case KEY_3DVIEWPORTS_SET1_10
                Return cube.Classifications.Add(key, "3D Viewport Set 1:10", "10th 3D viewports.", GetBelritroIdenitificationSource(cube), GetOrAdd3DViewportClassification(KEY_3DVIEWPORTS_SET1, cube))

            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Marked Obsolete; it only adds the type-hierarchy root DC:TH by calling
    ''' AddTypeHierarchyClassification, with that function's lack of a Contains check.
    ''' </summary>
    <Obsolete>
    Public Shared Sub CreateClassificationRefenceClassificationKeys(model As DataCube.DataModel.Model)
        AddTypeHierarchyClassification(model)
    End Sub

    ''' <summary>
    ''' Adds DC:CRC as a root with True in place of a parent, again without a Contains check.
    ''' </summary>
    <Obsolete>
    Public Shared Function AddClassificationReferenceClassification(model As DataCube.DataModel.Model) As SemanticClassification
        Return model.Cube.Classifications.Add(GetClassificationReferenceClassificationRootKey, "Classification References", "Classification for storing links to classifications.", GetBelritroIdenitificationSource(model), True)
    End Function
    ''' <summary>
    ''' Returns DC:CRC; the per-item keys from GetClassificationReferenceClassificationKey use a
    ''' DC:C:CRC: prefix rather than this one.
    ''' </summary>
    <Obsolete>
    Public Shared Function GetClassificationReferenceClassificationRootKey() As String
        Return CLASSIFICATIONREFERENCECLASSIFICATION_ROOT_KEY
    End Function

    ''' <summary>
    ''' Adds one reference item under the given parent. The key is uppercased but the name keeps
    ''' item as passed, so "Abc" and "ABC" map to the same key DC:C:CRC:ABC while their names
    ''' differ, and the second Add receives a key that already exists.
    ''' </summary>
    Private Shared Function AddClassificationReferenceItemClassification(model As DataCube.DataModel.Model, item As String, description As String, parent As SemanticClassification) As SemanticClassification
        Return model.Cube.Classifications.Add(GetClassificationReferenceClassificationKey(item), item, description, GetBelritroIdenitificationSource(model), parent)
    End Function

    ''' <summary>
    ''' Uppercases item with the current culture through ToUpper before formatting, so "abc" gives
    ''' DC:C:CRC:ABC; a Nothing item throws NullReferenceException at ToUpper.
    ''' </summary>
    Public Shared Function GetClassificationReferenceClassificationKey(item As String) As String
        Return String.Format(CLASSIFICATIONREFERENCECLASSIFICATION_KEY, item.ToUpper)
    End Function


    ''' <summary>
    ''' Lookup-or-create for the EXPRESS inverse key, added with False and no parent.
    ''' </summary>
    Public Shared Function GetExpressInverseClassification(ByRef cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_INVERSE_KEY) Then
            Return cube.Classifications(EXPRESS_INVERSE_KEY)
        Else
            Return cube.Classifications.Add(EXPRESS_INVERSE_KEY, "Inverse", "Classification for inverse attributes in EXPRESS schema format.", False)
        End If
    End Function

    ''' <summary>
    ''' Mandatory root, added with True; the IFC2X3 and IFC4 mandatory getters call this to obtain
    ''' their parent.
    ''' </summary>
    Public Shared Function GetExpressMandatoryClassification(ByRef cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_MANDATORY_KEY) Then
            Return cube.Classifications(EXPRESS_MANDATORY_KEY)
        Else
            Return cube.Classifications.Add(EXPRESS_MANDATORY_KEY, "Mandatory", "Classification for mandatory attributes in EXPRESS schema format.", True)
        End If
    End Function
    ''' <summary>
    ''' On an empty cube this adds ISO:EXPRESS:MANDATORY first, then the IFC2X3 key under it. Both
    ''' schema children carry the display name Mandatory, so only the key tells them apart.
    ''' </summary>
    Public Shared Function GetIfc2x3MandatoryClassification(ByRef cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_MANDATORY_IFC2X3_KEY) Then
            Return cube.Classifications(EXPRESS_MANDATORY_IFC2X3_KEY)
        Else
            Return cube.Classifications.Add(EXPRESS_MANDATORY_IFC2X3_KEY, "Mandatory", "Classification for mandatory attributes in IFC 2x3 schema format.", GetExpressMandatoryClassification(cube))
        End If
    End Function
    ''' <summary>
    ''' Same pattern as the IFC2X3 getter and the same parent; after both run, MANDATORY has two
    ''' children.
    ''' </summary>
    Public Shared Function GetIfc4MandatoryClassification(ByRef cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_MANDATORY_IFC4_KEY) Then
            Return cube.Classifications(EXPRESS_MANDATORY_IFC4_KEY)
        Else
            Return cube.Classifications.Add(EXPRESS_MANDATORY_IFC4_KEY, "Mandatory", "Classification for mandatory attributes in IFC 4 schema format.", GetExpressMandatoryClassification(cube))
        End If
    End Function

    'Aggregation Types
    Public Shared Function GetExpressAggregationTypeClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE, "Aggregation Type", "Classifications for aggregation types in EXPRESS schema format.", True)
        End If
    End Function
    ''' <summary>
    ''' Kind getters such as this one add their key under the aggregation root, creating the root
    ''' first when it is missing.
    ''' </summary>
    Public Shared Function GetExpressListClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_LIST) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_LIST)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_LIST, "List", "Classifications for list aggregation type in EXPRESS schema format.", GetExpressAggregationTypeClassification(cube))
        End If
    End Function
    ''' <summary>
    ''' Schema getters go one level deeper: GetIfc2x3ListClassification on an empty cube adds
    ''' AGGRTYPE, then AGGRTYPE:LIST, then AGGRTYPE:LIST:IFC2X3, three entries, and returns the
    ''' last.
    ''' </summary>
    Public Shared Function GetIfc2x3ListClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_LIST_IFC2X3) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_LIST_IFC2X3)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_LIST_IFC2X3, "List", "Classifications for list aggregation type in IFC 2x3 schema format.", GetExpressListClassification(cube))
        End If
    End Function
    Public Shared Function GetIfc4ListClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_LIST_IFC4) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_LIST_IFC4)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_LIST_IFC4, "List", "Classifications for list aggregation type in IFC 4 schema format.", GetExpressListClassification(cube))
        End If
    End Function
    ''' <summary>
    ''' Unique list follows the same three-level shape as list, with its own kind key under the
    ''' aggregation root.
    ''' </summary>
    Public Shared Function GetExpressUniqueListClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_UNIQUE_LIST) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_UNIQUE_LIST)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_UNIQUE_LIST, "Unique List", "Classifications for unique list aggregation type in EXPRESS schema format.", GetExpressAggregationTypeClassification(cube))
        End If
    End Function
    Public Shared Function GetIfc2x3UniqueListClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_UNIQUE_LIST_IFCX3) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_UNIQUE_LIST_IFCX3)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_UNIQUE_LIST_IFCX3, "Unique List", "Classifications for unique list aggregation type in IFC 2x3 schema format.", GetExpressUniqueListClassification(cube))
        End If
    End Function
    Public Shared Function GetIfc4UniqueListClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_UNIQUE_LIST_IFC4) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_UNIQUE_LIST_IFC4)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_UNIQUE_LIST_IFC4, "Unique List", "Classifications for unique list aggregation type in IFC 4 schema format.", GetExpressUniqueListClassification(cube))
        End If
    End Function
    Public Shared Function GetExpressSetClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_SET) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_SET)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_SET, "Set", "Classifications for set aggregation type in EXPRESS schema format.", GetExpressAggregationTypeClassification(cube))
        End If
    End Function
    Public Shared Function GetIfc2x3SetClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_SET_IFC2X3) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_SET_IFC2X3)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_SET_IFC2X3, "Set", "Classifications for set aggregation type in IFC 2x3 schema format.", GetExpressSetClassification(cube))
        End If
    End Function
    Public Shared Function GetIfc4SetClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_SET_IFC4) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_SET_IFC4)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_SET_IFC4, "Set", "Classifications for set aggregation type in IFC 4 schema format.", GetExpressSetClassification(cube))
        End If
    End Function
    ''' <summary>
    ''' Bag kind; its IFC2X3 and IFC4 getters below reuse it as their parent through the same
    ''' Contains-then-Add pattern.
    ''' </summary>
    Public Shared Function GetExpressBagClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_BAG) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_BAG)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_BAG, "Bag", "Classifications for bag aggregation type in EXPRESS schema format.", GetExpressAggregationTypeClassification(cube))
        End If
    End Function
    Public Shared Function GetIfc2x3BagClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_BAG_IFC2X3) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_BAG_IFC2X3)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_BAG_IFC2X3, "Bag", "Classifications for bag aggregation type in IFC 2x3 schema format.", GetExpressBagClassification(cube))
        End If
    End Function
    Public Shared Function GetIfc4BagClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_BAG_IFC4) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_BAG_IFC4)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_BAG_IFC4, "Bag", "Classifications for bag aggregation type in IFC 4 schema format.", GetExpressBagClassification(cube))
        End If
    End Function
    ''' <summary>
    ''' Array is the last kind: running both of its schema getters on a fresh cube adds four
    ''' entries, the root, ARRAY and its two children, and the second getter adds only its own key.
    ''' </summary>
    Public Shared Function GetExpressArrayClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_ARRAY) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_ARRAY)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_ARRAY, "Array", "Classifications for array aggregation type in EXPRESS schema format.", GetExpressAggregationTypeClassification(cube))
        End If
    End Function
    Public Shared Function GetIfc2x3ArrayClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_ARRAY_IFC2X3) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_ARRAY_IFC2X3)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_ARRAY_IFC2X3, "Array", "Classifications for array aggregation type in IFC 2x3 schema format.", GetExpressArrayClassification(cube))
        End If
    End Function
    ''' <summary>
    ''' Like every getter here it returns the existing entry on repeat calls, so calling it once per
    ''' attribute adds the key only once.
    ''' </summary>
    Public Shared Function GetIfc4ArrayClassification(cube As Cube) As NamedClassification
        If cube.Classifications.Contains(EXPRESS_AGGR_TYPE_ARRAY_IFC4) Then
            Return cube.Classifications(EXPRESS_AGGR_TYPE_ARRAY_IFC4)
        Else
            Return cube.Classifications.Add(EXPRESS_AGGR_TYPE_ARRAY_IFC4, "Array", "Classifications for array aggregation type in IFC 4 schema format.", GetExpressArrayClassification(cube))
        End If
    End Function

End Class
End Namespace
