Imports Belritro.Simplebim.Developer.Core.Application

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC
''' <summary>
''' Shared holder for configuration keys (CONFKEY_*) and values (CONFVALUE_*), plus two on/off
''' checks. The string value is what gets stored and looked up, not the constant name. Several
''' constants share one string, so code that reads that string cannot tell which constant set it.
''' </summary>
Public Class Configurations
    'ict configurations
    Public Const CONFKEY_SPEAK As String = "SPEAK"
    Public Const CONFKEY_LISTEN As String = "LISTEN"
    Public Const CONFKEY_DRAG As String = "DRAG"
    Public Const CONFKEY_DROP As String = "DROP"
    Public Const CONFKEY_ACTION As String = "ACTION"
    Public Const CONFKEY_AUTOZOOM As String = "AUTOZOOM"
    Public Const CONFKEY_LISTEN_UPDATE As String = "LISTEN_UPDATE"
    Public Const CONFKEY_SELECT_CLEAR As String = "SELECT_CLEAR"
    Public Const CONFKEY_ISOLATE_CLEAR As String = "ISOLATE_CLEAR"
    Public Const CONFKEY_GHOST_ALL As String = "GHOST_ALL"
    Public Const CONFKEY_GHOST_CLEAR As String = "GHOST_CLEAR"
    Public Const CONFKEY_RELOAD_APPEARANCES As String = "RELOAD_APPEARANCES"
    Public Const CONFKEY_RELOAD_ACTORS As String = "RELOAD_ACTORS"
    Public Const CONFKEY_3D_SNAPSHOT As String = "3D_SNAPSHOT"
    Public Const CONFKEY_3D_SETCAMERA = "SETCAMERA"
    ''' <summary>
    ''' The names carry a 3D_ prefix but the values do not (3D_SNAPSHOT and the 3D pick-point keys
    ''' keep theirs). Matching must use the value.
    ''' </summary>
    Public Const CONFKEY_3D_BASICVIEW_TOP As String = "BASICVIEW_TOP"
    Public Const CONFKEY_3D_BASICVIEW_BOTTOM As String = "BASICVIEW_BOTTOM"
    Public Const CONFKEY_3D_BASICVIEW_LEFT As String = "BASICVIEW_LEFT"
    Public Const CONFKEY_3D_BASICVIEW_RIGHT As String = "BASICVIEW_RIGHT"
    Public Const CONFKEY_3D_BASICVIEW_FRONT As String = "BASICVIEW_FRONT"
    Public Const CONFKEY_3D_BASICVIEW_BACK As String = "BASICVIEW_BACK"
    Public Const CONFKEY_3D_RESET As String = "RESET"
    Public Const CONFKEY_3D_ZOOM_ALL As String = "ZOOMTOALL"
    Public Const CONFKEY_3D_ZOOM_SELECTED As String = "ZOOMTOSELECTED"
    ''' <summary>
    ''' Same string as CONFKEY_AREASELECTION, so the 3D action key and the viewer setting key are
    ''' the same key in any configuration that holds both.
    ''' </summary>
    Public Const CONFKEY_3D_AREASELECTION As String = "AREASELECTION"
    Public Const CONFKEY_3D_SETCOLORS As String = "SETCOLORS"
    Public Const CONFKEY_3D_SETDEFAULTQUICKSELECT As String = "SETDEFAULTQUICKSELECT"
    Public Const CONFKEY_3D_SELECTEDQUICKSELECT As String = "SELECTEDQUICKSELECT"
    Public Const CONFKEY_3D_PICKPOINTSSTART As String = "3DPICKPOINTSSTART"
    Public Const CONFKEY_3D_PICKPOINTSENDED As String = "3DPICKPOINTSENDED"
    Public Const CONFKEY_3D_PICKPOINTSENDEDBYUSER As String = "3DPICKPOINTSENDEDBYUSER"
    Public Const CONFKEY_3D_POINTPICKED As String = "3DPOINTPICKED"
    Public Const CONFKEY_3D_SHOWCOORDINATESYSTEMPOINT As String = "3DSHOWCOORDSYSTEMPOINT"
    Public Const CONFKEY_3D_HIDECOORDINATESYSTEMPOINT As String = "3DHIDECOORDSYSTEMPOINT"
    Public Const CONFKEY_3D_SHOWPIVOTPOINT As String = "3DSHOWPIVOTPOINT"
    Public Const CONFKEY_3D_HIDEPIVOTPOINT As String = "3DHIDEPIVOTPOINT"
    'selection table
    Public Const CONFKEY_SELECTED_TABLE As String = "SELECTED_TABLE"
    Public Const CONFKEY_FIXED_TABLE As String = "FIXED_TABLE"
    Public Const CONFKEY_VISIBLE_TABLES As String = "VISIBLE_TABLES"
    Public Const CONFKEY_SELECTED_COLUMN As String = "SELECTED_COLUMN"
    Public Const CONFKEY_FIXED_COLUMN As String = "FIXED_COLUMN"
    Public Const CONFKEY_VISIBLE_COLUMNS As String = "VISIBLE_COLUMNS"
    'viewer configurations
    Public Const CONFKEY_PEELING As String = "PEELING"
    Public Const CONFKEY_CLIPPINGPLANES As String = "CLIPPINGPLANES"
    Public Const CONFKEY_GHOST As String = "GHOST"
    Public Const CONFKEY_FLY As String = "FLY"
    Public Const CONFKEY_VISUALIZATIONSTYLE As String = "VISUALIZATIONSTYLE"
    Public Const CONFKEY_DRAGDROPSTYLE As String = "DRAGDROPSTYLE"
    Public Const CONFKEY_DRAGDROPSNAPSHOT As String = "DRAGDROPSNAPSHOT"
    Public Const CONFKEY_SHOOTER As String = "SHOOTER"
    Public Const CONFKEY_TOOLTIP As String = "TOOLTIP"
    Public Const CONFKEY_SNAPSHOT As String = "SNAPSHOT"
    Public Const CONFKEY_BIMBANG As String = "BIMBANG"
    Public Const CONFKEY_PAINT As String = "PAINT"
    ''' <summary>
    ''' Same string as CONFKEY_3D_AREASELECTION. Setting one also sets the other.
    ''' </summary>
    Public Const CONFKEY_AREASELECTION As String = "AREASELECTION"
    Public Const CONFKEY_HIGHLIGHT As String = "HIGHLIGHT"
    Public Const CONFKEY_VIEWERMODE As String = "VIEWERMODE"
    Public Const CONFKEY_VIEWPORTS As String = "VIEWPORTS"
    Public Const CONFKEY_SHOWEDGES As String = "SHOWEDGES"
    Public Const CONFKEY_NODEFAULT As String = "NODEFAULT"

    Public Const CONFKEY_REQUIRED_CLASSIFICATION As String = "REQUIRED_CLASSIFICATION"

    Public Const CONFKEY_HIDE_IN_RIBBON As String = "HIDE_IN_RIBBON"

    'window configurations
    Public Const CONFKEY_LAYOUT As String = "LAYOUT"
    Public Const CONFKEY_GROUP_CATEGORY As String = "GROUP_CATEGORY"
    Public Const CONFKEY_NO_CAPTION As String = "NO_CAPTION"
    Public Const CONFKEY_NO_CLOSE As String = "NO_CLOSE"
    Public Const CONFKEY_NO_DRAG As String = "NO_DRAG"
    Public Const CONFKEY_NO_MAXIMIZE As String = "NO_MAXIMIZE"
    Public Const CONFKEY_RIBBON As String = "RIBBON"
    Public Const CONFKEY_FOOTER As String = "FOOTER"
    Public Const CONFKEY_TABS As String = "TABS"
    Public Const CONFKEY_FILE_NAME As String = "FILE_NAME"
    Public Const CONFKEY_REPORT_PROGRESS As String = "REPORT_PROGRESS"
    Public Const CONFKEY_CALL_NAME As String = "CALL_NAME"

    Public Const CONFKEY_RUN_FROM_SCRIPT As String = "RUN_FROM_SCRIPT"
    Public Const CONFKEY_RUN_FROM_TEMPLATE As String = "RUN_FROM_TEMPLATE"

    Public Const CONFKEY_TABS_ADD_NEW As String = "TABS_ADD_NEW"
    Public Const CONFKEY_TABS_ALLOW_CLOSE As String = "TABS_ALLOW_CLOSE"
    Public Const CONFKEY_TABS_ALLOW_RENAME As String = "TABS_ALLOW_RENAME"
    Public Const CONFKEY_TABS_ALLOW_SET_COLOR As String = "TABS_ALLOW_SET_COLOR"

    'commonly used configuration values
    Public Const CONFVALUE_ON As String = "ON"
    Public Const CONFVALUE_OFF As String = "OFF"
    Public Const CONFVALUE_VISIBLE As String = "VISIBLE"
    Public Const CONFVALUE_ON_VISIBLE As String = "ON_VISIBLE"
    Public Const CONFVALUE_OFF_VISIBLE As String = "OFF_VISIBLE"
    Public Const CONFVALUE_HIDDEN As String = "HIDDEN"
    Public Const CONFVALUE_ON_HIDDEN As String = "ON_HIDDEN"
    Public Const CONFVALUE_OFF_HIDDEN As String = "OFF_HIDDEN"
    Public Const CONFVALUE_COLLAPSED As String = "COLLAPSED"
    Public Const CONFVALUE_ALL As String = "ALL"
    ''' <summary>
    ''' These are digit strings, not numbers. Compare them as text, not after parsing.
    ''' </summary>
    Public Const CONFVALUE_ONE As String = "1"
    Public Const CONFVALUE_TWO As String = "2"
    Public Const CONFVALUE_THREE As String = "3"

    'viewer modes
    Public Const CONFVALUE_PERSPECTIVE As String = "PERS"
    Public Const CONFVALUE_ORTHOGONAL As String = "ORTH"
    Public Const CONFVALUE_PERSPECTIVE_HIDDEN As String = "PERS_HIDDEN"
    Public Const CONFVALUE_ORTHOGONAL_HIDDEN As String = "ORTH_HIDDEN"
    'viewer styles
    Public Const CONFVALUE_OBJECTS As String = "OBJECTS"
    Public Const CONFVALUE_DATA As String = "DATA"
    ''' <summary>
    ''' Same string as CONFKEY_TOOLTIP. It is only told apart by being used as a value rather than a
    ''' key.
    ''' </summary>
    Public Const CONFVALUE_TOOLTIP As String = "TOOLTIP"
    Public Const CONFVALUE_OBJECTS_HIDDEN As String = "OBJECTS_HIDDEN"
    Public Const CONFVALUE_DATA_HIDDEN As String = "DATA_HIDDEN"
    Public Const CONFVALUE_TOOLTIP_HIDDEN As String = "TOOLTIP_HIDDEN"

    'object tools
    Public Const CONFVALUE_SELECT As String = "SELECT"
    Public Const CONFVALUE_ISOLATE As String = "ISOLATE"
    Public Const CONFVALUE_REVEAL As String = "REVEAL"
    Public Const CONFVALUE_SELECT_HIDDEN As String = "SELECT_HIDDEN"
    Public Const CONFVALUE_ISOLATE_HIDDEN As String = "ISOLATE_HIDDEN"
    Public Const CONFVALUE_REVEAL_HIDDEN As String = "REVEAL_HIDDEN"
    'actions
    Public Const CONFVALUE_CREATE_GROUP As String = "CREATE_GROUP"

    'IFC export module configurations
    Public Const CONFKEY_WRITE_ALL_COLUMNS As String = "WRITE_ALL_COLUMNS"

    Public Const CONFKEY_SCOPE As String = "SCOPE"
    Public Const CONFKEY_IFCVERSION As String = "IFCVERSION"

    Public Const CONFKEY_WRITE_WALL_CONNECTIONS As String = "WRITE_WALL_CONNECTIONS"
    Public Const CONFKEY_WRITE_ORIG_CLASSIFICATION As String = "WRITE_ORIG_CLASSIFICATION"
    Public Const CONFKEY_WRITE_ORIG_MATERIAL As String = "WRITE_ORIG_MATERIAL"
    Public Const CONFKEY_WRITE_ORIG_LAYERASSIGNMENT As String = "WRITE_ORIG_LAYERASSIGNMENT"
    Public Const CONFKEY_WRITE_ORIG_SYSTEMS As String = "WRITE_ORIG_SYSTEMS"
    Public Const CONFKEY_WRITE_ORIG_GROUPS As String = "WRITE_ORIG_GROUPS"
    Public Const CONFKEY_WRITE_ORIG_ELECTRICALCIRCUITS As String = "WRITE_ORIG_ELECTRICALCIRCUITS"
    Public Const CONFKEY_WRITE_ORIG_ZONES As String = "WRITE_ORIG_ZONES"
    ''' <summary>
    ''' The stored key is "SB", not a name built from the constant. Anything that reads or writes
    ''' this setting by its literal key must use "SB".
    ''' </summary>
    Public Const CONFKEY_WRITE_SPACEBOUNDARIES As String = "SB"
    Public Const CONFKEY_WRITE_COPYRIGHT As String = "WRITE_COPYRIGHT"
    Public Const CONFKEY_WRITE_MODELINFO As String = "WRITE_MODELINFO"
    ''' <summary>
    ''' The stored key is WRITE_ORIGINAL_COLORS, which does not follow the constant name.
    ''' </summary>
    Public Const CONFKEY_WRITE_COLORS As String = "WRITE_ORIGINAL_COLORS"
    Public Const CONFKEY_WRITE_OPENINGS_OF_EXCLUDED_OBJECTS As String = "WRITE_OPENINGS_OF_EXCLUDED_OBJECTS"
    Public Const CONFKEY_WRITE_EXCLUDE_OPENINGS_OF_ALL_OBJECTS As String = "WRITE_EXCLUDE_OPENINGS_OF_ALL_OBJECTS"
    Public Const CONFKEY_WRITE_LEGACY_COLORS As String = "WRITE_LEGACY_COLORS"
    Public Const CONFKEY_WRITE_GRIDS As String = "WRITE_GRIDS"
    Public Const CONFKEY_WRITE_PROPERTYSETSFOROPENINGS As String = "WRITE_PROPERTYSETSFOROPENINGS"
    Public Const CONFKEY_WRITE_REINFORCINGBARS As String = "WRITE_REINFORCINGBARS"
    ''' <summary>
    ''' The stored key has no underscore between ORIGINAL and CONTAINMENT, unlike the other
    ''' WRITE_ORIG_* keys.
    ''' </summary>
    Public Const CONFKEY_WRITE_ORIG_CONTAINMENT As String = "WRITE_ORIGINALCONTAINMENT"
    Public Const CONFKEY_WRITE_TYPEOBJECTS As String = "WRITE_TYPEOBJECTS"
    Public Const CONFKEY_WRITE_MAPPEDGEOMETRY As String = "WRITE_MAPPEDGEOMETRY"

    Public Const CONFKEY_FILE_MARK As String = "FILE_MARK"
    Public Const CONFKEY_FILE_MARK2 As String = "FILE_MARK2"
    Public Const CONFKEY_HEADER_MARK As String = "HEADER_MARK"
    Public Const CONFKEY_ENCODING As String = "ENCODING"

    Public Const CONFVALUE_IFC2X3 As String = "IFC2X3"
    Public Const CONFVALUE_IFC4 As String = "IFC4"
    Public Const CONFVALUE_SCOPE_SIMPLEBIM As String = "SIMPLEBIM"
    ''' <summary>
    ''' Same string as CONFVALUE_ALL, so a SCOPE of ALL cannot be told apart from the general ALL
    ''' value.
    ''' </summary>
    Public Const CONFVALUE_SCOPE_ALL As String = "ALL"

    Public Const CONFVALUE_FILE_MARK_EDITED As String = "EDITED"
    ''' <summary>
    ''' The leading space is part of the value.
    ''' </summary>
    Public Const CONFVALUE_HEADER_MARK_EDITED_BY_SIMPLEBIM As String = " (EDITED BY SIMPLEBIM)"

    Public Const CONFVALUE_SHIFTJIS As String = "SHIFTJIS"

    ''' <summary>
    ''' Key for unique buckets
    ''' </summary>
    Public Const CONFKEY_USEUNIQUEBUCKETS As String = "USEUNIQUECLASSIFICATIONS"
    ''' <summary>
    ''' Key for bucket label properties
    ''' </summary>
    Public Const CONFKEY_BUCKETLABELPRORERTIES As String = "BUCKETLABELPRORERTIES"
    ''' <summary>
    ''' Key for bucket classifications
    ''' </summary>
    Public Const CONFKEY_BUCKETCLASSIFICATIONS As String = "BUCKETCLASSIFICATIONS"
    ''' <summary>
    ''' Key for bucket properties
    ''' </summary>
    Public Const CONFKEY_BUCKETPROPERTIES As String = "BUCKETPROPERTIES"
    ''' <summary>
    ''' Key for bucket names
    ''' </summary>
    Public Const CONFKEY_BUCKETNAMES As String = "BUCKETNAMES"
    ''' <summary>
    ''' Key for classification title property
    ''' </summary>
    Public Const CONFKEY_USECLASSIFICATIONNAMEASTITLE As String = "USECLASSIFICATIONNAMEASTITLE"
    ''' <summary>
    ''' Key for showing drag and drop titles (Actors and TitleProviders)
    ''' </summary>
    Public Const CONFKEY_SHOWDRAGANDDROPTITLES As String = "SHOWDRAGANDDROPTITLES"
    ''' <summary>
    ''' Key for drag and drop custom titles
    ''' </summary>
    Public Const CONFKEY_DRAGANDDROPTITLES As String = "DRAGANDDROPTITLES"
    ''' <summary>
    ''' Key for showing special enabled grouped actor in a layout
    ''' </summary>
    Public Const CONFKEY_ENABLELANDINGZONE As String = "ENABLELANDINGZONE"
    ''' <summary>
    ''' Key to show group actor title
    ''' </summary>
    Public Const CONFKEY_SHOWTITLES As String = "SHOWTITLES"
    ''' <summary>
    ''' Key for number of viewports
    ''' </summary>
    Public Const CONFKEY_NUMBEROFVIEWPORTS As String = "NUMBEROFVIEWPORTS"
    ''' <summary>
    ''' Key for enabling pages
    ''' </summary>
    Public Const CONFKEY_ENABLEPAGES As String = "ENABLEPAGES"
    ''' <summary>
    ''' Key to specify bucket type
    ''' </summary>
    Public Const CONFKEY_BUCKETTYPE As String = "BUCKETTYPE"
    ''' <summary>
    ''' Key for special first bucket
    ''' </summary>
    Public Const CONFKEY_SPECIALFIRSTBUCKET As String = "SPECIALFIRSTBUCKET"
    ''' <summary>
    ''' Key for keeping special bucket on the left
    ''' </summary>
    Public Const CONFKEY_KEEPSPECIALBUCKETONLEFT As String = "KEEPSPECIALBUCKETONLEFT"
    ''' <summary>
    ''' Key for creating classifications on the fly for elements
    ''' </summary>
    Public Const CONFKEY_CREATECLASSIFICATIONSONTHEFLY As String = "CREATECLASSIFICATIONSONTHEFLY"
    ''' <summary>
    ''' Key for showing bucket labels
    ''' </summary>
    Public Const CONFKEY_SHOWLABELS As String = "SHOWLABELS"
    ''' <summary>
    ''' Key for showing bucket expand button
    ''' </summary>
    Public Const CONFKEY_SHOWEXPANDBUTTON As String = "SHOWEXPANDBUTTON"
    ''' <summary>
    ''' Key for showing bucket title buttons
    ''' </summary>
    Public Const CONFKEY_SHOWTITLEBUTTONS As String = "SHOWTITLEBUTTONS"
    ''' <summary>
    ''' Key for default bucket name
    ''' </summary>
    Public Const CONFKEY_DEFAULTBUCKETNAME As String = "DEFAULTBUCKETNAME"
    ''' <summary>
    ''' Key for renderer type
    ''' </summary>
    Public Const CONFKEY_RENDERERTYPE As String = "RENDERERTYPE"
    ''' <summary>
    ''' Key for landing zone preview during drag and drop
    ''' </summary>
    Public Const CONFKEY_LANDINGZONEPREVIEW As String = "LANDINGZONEPREVIEW"
    ''' <summary>
    ''' Key for culling properties
    ''' </summary>
    Public Const CONFKEY_CULLINGPROPERTIES As String = "CULLINGPROPERTIES"
    ''' <summary>
    ''' Key for use custom configurations
    ''' <para>customizing visible tables, columns etc.</para>
    ''' </summary>
    Public Const CONFKEY_USECUSTOMCONFIGURATIONS As String = "USECUSTOMCONFIGURATIONS"
    ''' <summary>
    ''' Key for processing buildingstorey names
    ''' </summary>
    Public Const CONFKEY_PROCESSBUILDINGSTOREYNAMES As String = "PROCESSBUILDINGSTOREYNAMES"
    ''' <summary>
    ''' Key for processing associations
    ''' </summary>
    Public Const CONFKEY_PROCESSASSOCIATIONS As String = "PROCESSASSOCIATIONS"
    ''' <summary>
    ''' Key for processing CDBTable 2010s
    ''' </summary>
    Public Const CONFKEY_PROCESSCREATECDB2010TABLES As String = "PROCESSCREATECDB2010TABLES"
    ''' <summary>
    ''' Key for adding parent geometry for asign buckets
    ''' </summary>
    Public Const CONFKEY_PROCESSADDPARENTREFERENCEGEOMETRY As String = "ADDPARENTREFERENCEGEOMETRY"
    ''' <summary>
    ''' Key for processing assign to spatial elements
    ''' </summary>
    Public Const CONFKEY_PROCESSSPATIALELEMENTS As String = "PROCESSSPATIALELEMENTS"
    ''' <summary>
    ''' Key for processing no host filling elements
    ''' </summary>
    Public Const CONFKEY_PROCESSSTANDALONEFILLINGS As String = "PROCESSSTANDALONEFILLINGS"
    ''' <summary>
    ''' Key for processing elements with openings (donuts)
    ''' </summary>
    Public Const CONFKEY_PROCESSDONUTS As String = "PROCESSDONUTS"
    ''' <summary>
    ''' Key for processing wall assemblies
    ''' </summary>
    Public Const CONFKEY_PROCESSWALLASSEMBLIES As String = "PROCESSWALLASSEMBLIES"
    ''' <summary>
    ''' Key for processing geometry types
    ''' </summary>
    Public Const CONFKEY_PROCESSGEOMETRYTYPES As String = "PROCESSGEOMETRYTYPES"
    ''' <summary>
    ''' Key for processing layercolors
    ''' </summary>
    Public Const CONFKEY_PROCESSLAYERSANDCOLORS As String = "PROCESSLAYERSANDCOLORS"
    ''' <summary>
    ''' Key for processing child actors to parent actors
    ''' </summary>
    Public Const CONFKEY_PROCESSCOPYCHILDACTORSTOPARENT As String = "PROCESSCOPYCHILDACTORSTOPARENT"
    ''' <summary>
    ''' Value for default action COPY ACTORS BETWEEN TABLES
    ''' </summary>
    Public Const CONFKEY_COPYACTORS As String = "COPYACTORS"

    ''' <summary>
    ''' Private constructor, so the class cannot be instantiated. Use its constants and Shared
    ''' functions through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reports whether a key counts as switched on in a module configuration. A missing key is off.
    ''' A key that is present but whose value cannot be read is on. Otherwise the stored value
    ''' decides. For every input this returns the opposite of IsConfigurationOff.
    ''' </summary>
    Public Shared Function IsConfigurationOn(config As ModuleConfiguration, key As String) As Boolean
        Dim result As Boolean
        ' Initialised so the variable has a defined value before it is passed to TryGetValue. It
        ' is only read after TryGetValue succeeds.
        Dim value As String = String.Empty
        ' The presence check comes first so that a missing key is kept apart from a key whose
        ' value read fails. Those two cases give opposite results.
        If Not config.Contains(key) Then
            result = False
        ElseIf Not config.TryGetValue(key, value) Then
            result = True
        Else
            result = Not value.Equals(CONFVALUE_OFF, StringComparison.OrdinalIgnoreCase)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reports whether a key counts as switched off. Each branch is the exact negation of the
    ''' matching branch in IsConfigurationOn, so a missing key is off and a present but unreadable
    ''' key is not off. Any change to one function's branches needs the mirrored change here, or the
    ''' two checks will disagree.
    ''' </summary>
    Public Shared Function IsConfigurationOff(config As ModuleConfiguration, key As String) As Boolean
        Dim result As Boolean
        Dim value As String = String.Empty
        ' A missing key counts as off, matching the False that IsConfigurationOn returns for it.
        If Not config.Contains(key) Then
            result = True
        ElseIf Not config.TryGetValue(key, value) Then
            result = False
        Else
            result = value.Equals(CONFVALUE_OFF, StringComparison.OrdinalIgnoreCase)
        End If
        Return result
    End Function

End Class

End Namespace
