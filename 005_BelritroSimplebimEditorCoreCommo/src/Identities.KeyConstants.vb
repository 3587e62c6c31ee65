Partial Public Class Identities

    ''' <summary>
    ''' Each value in this part is the key under which an identity is saved in a model's cube.
    ''' Renaming one makes GetIdentity miss the identity already saved under the old string and
    ''' register a fresh one beside it. The values are Const, so they are compiled into every
    ''' assembly that uses them, and those assemblies must be rebuilt after a change.
    ''' </summary>
    Public Const KEY_TABLE_VALUELISTS As String = "DC:VALLST"

    ''' <summary>
    ''' This key sits directly under "DC:" rather than under the value-list prefix, so a change to
    ''' KEY_TABLE_VALUELISTS leaves it untouched.
    ''' </summary>
    Public Const KEY_COL_MODELVIEW As String = "DC:MODELVIEW"

    ''' <summary>
    ''' This key is written out in full rather than composed. It equals KEY_TABLE_VALUELISTS &amp;
    ''' ":TBLID", yet a change of that prefix would not carry over to it, while the composed keys
    ''' below would follow.
    ''' </summary>
    Public Const KEY_COL_TABLEIDENTITY As String = "DC:VALLST:TBLID"

    ''' <summary>
    ''' Composed at compile time, so with the prefix "DC:VALLST" this reads "DC:VALLST:GRPGUID".
    ''' GetIdentity handles this key and the next, but Keys does not list them.
    ''' </summary>
    Public Const KEY_COL_GROUPGUID As String = KEY_TABLE_VALUELISTS & ":GRPGUID"
    ''' <summary>
    ''' Reads "DC:VALLST:GRPCATCLS" with the current prefix.
    ''' </summary>
    Public Const KEY_COL_GROUPCATEGORYCLASSIFICATION As String = KEY_TABLE_VALUELISTS & ":GRPCATCLS"

    ''' <summary>
    ''' The value-list column keys from here through KEY_COL_REQUIREUNIQUE all take the prefix, for
    ''' example "DC:VALLST:COLID" and "DC:VALLST:TXTOP". Each suffix must stay distinct, because the
    ''' cube finds identities by the whole string and a clash would return one identity for two
    ''' columns.
    ''' </summary>
    Public Const KEY_COL_COLUMNIDENTITY As String = KEY_TABLE_VALUELISTS & ":COLID"
    Public Const KEY_COL_VALUESTYPE As String = KEY_TABLE_VALUELISTS & ":VALSTYPE"
    Public Const KEY_COL_VALIDATIONTARGET As String = KEY_TABLE_VALUELISTS & ":VALIDATIONTARGET"
    Public Const KEY_COL_TEXTVALUES As String = KEY_TABLE_VALUELISTS & ":TXTVALS"
    Public Const KEY_COL_TEXTOPERATOR As String = KEY_TABLE_VALUELISTS & ":TXTOP"
    Public Const KEY_COL_TEXTCASESENSITIVE As String = KEY_TABLE_VALUELISTS & ":TXTCS"

    ''' <summary>
    ''' Reads "DC:VALLST:EMPTYVALSOK" with the current prefix. Like the other composed keys, it
    ''' moves with any change to KEY_TABLE_VALUELISTS.
    ''' </summary>
    Public Const KEY_COL_EMPTYVALUESOK As String = KEY_TABLE_VALUELISTS & ":EMPTYVALSOK"
    Public Const KEY_COL_REQUIREUNIQUE As String = KEY_TABLE_VALUELISTS & ":REQUNIQUE"

    ''' <summary>
    ''' the smallest dimension of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_WALL_THICKNESS_BB As String = "DC:QTO:WALL.THICKNESS-BB"

    ''' <summary>
    ''' The area of the largest surface
    ''' </summary>
    Public Const KEY_ALL_AREA_LARGEST_SURFACE_NET As String = "DC:QTO:ALL.AREA-LARGEST-SURFACE-NET"

    ''' <summary>
    ''' the most significant length dimension of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_BEAM_LENGTH_BB As String = "DC:QTO:BEAM.LENGTH-BB"

    ''' <summary>
    ''' the width of the bounding rectangle
    ''' </summary>
    Public Const KEY_BEAM_PROFILE_WIDTH_BB As String = "DC:QTO:BEAM.PROFILE-WIDTH-BB"

    ''' <summary>
    ''' the height of the bounding rectangle
    ''' </summary>
    Public Const KEY_BEAM_PROFILE_HEIGHT_BB As String = "DC:QTO:BEAM.PROFILE-HEIGHT-BB"

    ''' <summary>
    ''' the height of the column along the bounding box dimension
    ''' </summary>
    Public Const KEY_COLUMN_HEIGHT_BB As String = "DC:QTO:COLUMN.HEIGHT-BB"

    ''' <summary>
    ''' the profile width, depending on the position of the column: ortho one dimension, non ortho width on largest projection (width first then height)
    ''' </summary>
    Public Const KEY_COLUMN_PROFILE_WIDTH_BB As String = "DC:QTO:COLUMN.PROFILE-WIDTH-BB"

    ''' <summary>
    ''' the profile height of the downward projection depending on the position of the column: ortho one dimension, non ortho width on largest projection (width first then height)
    ''' </summary>
    Public Const KEY_COLUMN_PROFILE_DEPTH_BB As String = "DC:QTO:COLUMN.PROFILE-DEPTH-BB"

    ''' <summary>
    ''' area of the side surfaces 
    ''' </summary>
    Public Const KEY_COLUMN_AREA_SIDES_NET As String = "DC:QTO:COLUMN.AREA-SIDES-NET"

    ''' <summary>
    ''' The area of the largest surface
    ''' </summary>
    Public Const KEY_WALL_AREA_SIDE_LARGER_NET As String = "DC:QTO:WALL.AREA-SIDE-LARGER-NET"

    ''' <summary>
    ''' The area of the largest surface (without window deduction, gross)
    ''' </summary>
    Public Const KEY_WALL_AREA_SIDE_LARGER_GROSS As String = "DC:QTO:WALL.AREA-SIDE-LARGER-GROSS"

    ''' <summary>
    ''' The area of the smaller surface
    ''' </summary>
    Public Const KEY_WALL_AREA_SIDE_SMALLER_NET As String = "DC:QTO:WALL.AREA-SIDE-SMALLER-NET"

    ''' <summary>
    ''' The area of the smaller surface
    ''' </summary>
    Public Const KEY_WALL_AREA_SIDE_SMALLER_GROSS As String = "DC:QTO:WALL.AREA-SIDE-SMALLER-GROSS"

    ''' <summary>
    ''' The average area of larger and smaller sides (minus openings)
    ''' </summary>
    Public Const KEY_WALL_AREA_SIDES_AVERAGE_NET As String = "DC:QTO:WALL.AREA-SIDES-AVERAGE-NET"

    ''' <summary>
    ''' The average area of larger and smaller sides (without deductions)
    ''' </summary>
    Public Const KEY_WALL_AREA_SIDES_AVERAGE_GROSS As String = "DC:QTO:WALL.AREA-SIDES-AVERAGE-GROSS"

    ''' <summary>
    ''' the area of the bounding rectangle, measured from its upper or lower side
    ''' </summary>
    Public Const KEY_WALL_AREA_SIDES_GROSS_BB As String = "DC:QTO:WALL.AREA-SIDES-GROSS-BB"

    ''' <summary>
    ''' the most significant length dimension of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_WALL_LENGTH_BB As String = "DC:QTO:WALL.LENGTH-BB"

    ''' <summary>
    ''' the width of the oriented bounding rectangle = any dimension unequal to thickness and length
    ''' </summary>
    Public Const KEY_WALL_HEIGHT_BB As String = "DC:QTO:WALL.HEIGHT-BB"

    ''' <summary>
    ''' The area of the opening, provided, the product is the filling of an opening
    ''' </summary>
    Public Const KEY_WINDOW_AREA_OPENING As String = "DC:QTO:WINDOW.AREA-OPENING"

    ''' <summary>
    ''' The area of the product, provided, the product is living without the opening geometry
    ''' </summary>
    Public Const KEY_WINDOW_AREA_PRODUCT As String = "DC:QTO:WINDOW.AREA-PRODUCT"

    ''' <summary>
    ''' the width of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_WINDOW_WIDTH_BB As String = "DC:QTO:WINDOW.WIDTH-BB"

    ''' <summary>
    ''' the height of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_WINDOW_HEIGHT_BB As String = "DC:QTO:WINDOW.HEIGHT-BB"

    ''' <summary>
    ''' the opening width of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_WINDOW_OPENING_WIDTH_BB As String = "DC:QTO:WINDOW.OPENING.WIDTH-BB"

    ''' <summary>
    ''' the opening height of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_WINDOW_OPENING_HEIGHT_BB As String = "DC:QTO:WINDOW.OPENING.HEIGHT-BB"

    ''' <summary>
	''' Equipment required for mobility impaired persons in public-access building
    ''' </summary>
    Public Const KEY_WINDOW_PRM As String = "DC:QTO:WINDOW:PRM"

    ''' <summary>
    ''' The door counterpart of KEY_WINDOW_PRM, which GetIdentity hands to the DC library.
    ''' </summary>
    Public Const KEY_DOOR_PRM As String = "DC:QTO:DOOR:PRM"

    ''' <summary>
    ''' Wood or other construction material forming the outer structural portion of a window or door.
    ''' </summary>
    Public Const KEY_WINDOW_FRAME As String = "DC:QTO:WINDOW:FRAME"

    ''' <summary>
    ''' The area of the opening, provided, the product is the filling of an opening
    ''' </summary>
    Public Const KEY_DOOR_AREA_OPENING As String = "DC:QTO:DOOR.AREA-OPENING"

    ''' <summary>
    ''' The area of the product, provided, the product is living without the opening geometry
    ''' </summary>
    Public Const KEY_DOOR_AREA_PRODUCT As String = "DC:QTO:DOOR.AREA-PRODUCT"

    ''' <summary>
    ''' the width of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_DOOR_WIDTH_BB As String = "DC:QTO:DOOR.WIDTH-BB"

    ''' <summary>
    ''' the height of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_DOOR_HEIGHT_BB As String = "DC:QTO:DOOR.HEIGHT-BB"

    ''' <summary>
    ''' the opening width of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_DOOR_OPENING_WIDTH_BB As String = "DC:QTO:DOOR.OPENING.WIDTH-BB"

    ''' <summary>
    ''' the opening height of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_DOOR_OPENING_HEIGHT_BB As String = "DC:QTO:DOOR.OPENING.HEIGHT-BB"

    ''' <summary>
    ''' Wood or other construction material forming the outer structural portion of a window or door.
    ''' </summary>
    Public Const KEY_DOOR_FRAME As String = "DC:QTO:DOOR:FRAME"

    ''' <summary>
    ''' the area of the upper or lower side of the slab extending the perimeter - sum_side_long_part
    ''' </summary>
    Public Const KEY_SLAB_AREA_TOP_NET As String = "DC:QTO:SLAB.AREA-TOP-NET"

    ''' <summary>
    ''' all faces sides of the slab surface's - openings
    ''' </summary>
    Public Const KEY_SLAB_AREA_SIDES_NET As String = "DC:QTO:SLAB.AREA-SIDES-NET"

    ''' <summary>
    ''' the smallest dimension of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_SLAB_THICKNESS_BB As String = "DC:QTO:SLAB.THICKNESS-BB"

    ''' <summary>
    ''' all faces sides of the slab surface's - openings
    ''' </summary>
    Public Const KEY_ROOF_AREA_SIDES_NET As String = "DC:QTO:ROOF.AREA-SIDES-NET"

    ''' <summary>
    ''' the thickness of the roof according to the smallest edge of the bounding rectangle
    ''' </summary>
    Public Const KEY_ROOF_THICKNESS_BB As String = "DC:QTO:ROOF.THICKNESS-BB"

    ''' <summary>
    ''' Equipment required for mobility impaired persons in public-access building
    ''' </summary>
    Public Const KEY_ROOF_PRM As String = "DC:QTO:ROOF:PRM"

    ''' <summary>
    ''' all faces sides of the footing surface's - openings
    ''' </summary>
    Public Const KEY_FOOTING_AREA_SIDES_NET As String = "DC:QTO:FOOTING.AREA-SIDES-NET"
    ''' <summary>
    ''' Footing width, height and length carry no summary. Their meaning is only in the descriptions
    ''' that GetIdentity registers, which give all three as bounding box measures.
    ''' </summary>
    Public Const KEY_FOOTING_WIDTH_BB As String = "DC:QTO:FOOTING.WIDTH-BB"
    Public Const KEY_FOOTING_HEIGHT_BB As String = "DC:QTO:FOOTING.HEIGHT-BB"
    Public Const KEY_FOOTING_LENGTH_BB As String = "DC:QTO:FOOTING.LENGTH-BB"

    ''' <summary>
    ''' the area of the banned base of the object
    ''' </summary>
    Public Const KEY_SPACE_AREA_FLOOR_NET As String = "DC:QTO:SPACE.AREA-FLOOR-NET"

    ''' <summary>
    ''' The area of all sides, including openings
    ''' </summary>
    Public Const KEY_SPACE_AREA_SIDES_GROSS As String = "DC:QTO:SPACE.AREA-SIDES-GROSS"

    ''' <summary>
    ''' Gross area excluding non-opening facets but including opening facets
    ''' </summary>
    Public Const KEY_SPACE_AREA_OPENINGS As String = "DC:QTO:SPACE.AREA-OPENINGS"

    ''' <summary>
    ''' Area of the space protruding the walls surfaces near openings
    ''' </summary>
    Public Const KEY_SPACE_AREA_SIDES_NET As String = "DC:QTO:SPACE.AREA-SIDES-NET"


    ''' <summary>
    ''' The height of the spaces bounding pla
    ''' </summary>
    Public Const KEY_SPACE_HEIGHT_BB As String = "DC:QTO:SPACE.HEIGHT-BB"

    ''' <summary>
    ''' Gross outer perimeter (bottom area)
    ''' </summary>
    Public Const KEY_SPACE_PERIMETER_GROSS As String = "DC:QTO:SPACE.PERIMETER-GROSS"

    ''' <summary>
	''' Equipment required for mobility impaired persons in public-access building
    ''' </summary>
    Public Const KEY_SLAB_PRM As String = "DC:QTO:SLAB:PRM"

    ''' <summary>
    ''' The steel weight keys put a colon between element and measure, as in
    ''' "DC:QTO:BEAM:STLWEIGHT", as do the PRM and FRAME keys. Most take-off keys use a dot there
    ''' instead. Lookups compare the whole string, so the separator has to stay as written.
    ''' </summary>
    Public Const KEY_BEAM_STLWEIGHT As String = "DC:QTO:BEAM:STLWEIGHT"
    Public Const KEY_COLUMN_STLWEIGHT As String = "DC:QTO:COLUMN:STLWEIGHT"
    Public Const KEY_PANEL_STLWEIGHT As String = "DC:QTO:PANEL:STLWEIGHT"

    ''' <summary>
    ''' the area of the upper or lower side of the ramp surface extending the perimeter - openings
    ''' </summary>
    Public Const KEY_RAMP_AREA_TOP_NET As String = "DC:QTO:RAMP.AREA-TOP-NET"

    ''' <summary>
    ''' all faces sides of the ramp surface's - openings
    ''' </summary>
    Public Const KEY_RAMP_AREA_SIDES_NET As String = "DC:QTO:RAMP.AREA-SIDES-NET"

    ''' <summary>
    ''' the area of the upper or lower side of the Rampflight surface extending the perimeter - openings
    ''' </summary>
    Public Const KEY_RAMPFLIGHT_AREA_TOP_NET As String = "DC:QTO:RAMPFLIGHT.AREA-TOP-NET"

    ''' <summary>
    ''' all faces sides of the ramp surface's - openings
    ''' </summary>
    Public Const KEY_RAMPFLIGHT_AREA_SIDES_NET As String = "DC:QTO:RAMPFLIGHT.AREA-SIDES-NET"

    ''' <summary>
    '''beam
    ''' </summary>
    Public Const KEY_BEAM_AREA_SIDES_NET As String = "DC:QTO:BEAM.AREA-SIDES-NET"

    ''' <summary>
    ''' the area of the upper or lower side of the wall extending the perimeter - openings
    ''' </summary>
    Public Const KEY_CURTAIN_WALL_AREA_SIDE_BB As String = "DC:QTO:CURTAIN_WALL.AREA-SIDE_BB"

    ''' <summary>
    ''' the most significant length dimension of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_CURTAIN_WALL_LENGTH_BB As String = "DC:QTO:CURTAIN_WALL.LENGTH-BB"

    ''' <summary>
    ''' the width of the oriented bounding rectangle = any dimension unequal to thickness and length
    ''' </summary>
    Public Const KEY_CURTAIN_WALL_HEIGHT_BB As String = "DC:QTO:CURTAIN_WALL.HEIGHT-BB"

    ''' <summary>
    ''' the smallest dimension of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_CURTAIN_WALL_THICKNESS_BB As String = "DC:QTO:CURTAIN_WALL.THICKNESS-BB"

    ''' <summary>
    ''' The "-ID" ending is part of the stored string for stair and stairflight height. It must stay
    ''' as written, or GetIdentity will not find identities already saved under it.
    ''' </summary>
    Public Const KEY_STAIR_HEIGHT_BB_ID As String = "DC:QTO:STAIR.HEIGHT-BB-ID"
    Public Const KEY_STAIRFLIGHT_HEIGHT_BB_ID As String = "DC:QTO:STAIRFLIGHT.HEIGHT-BB-ID"

    '' <summary>
    ''' the length dimension of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_BUILDINGELEMENTPROXY_LENGTH_BB As String = "DC:QTO:BUILDINGELEMENTPROXY.LENGTH-BB"

    ''' <summary>
    ''' the Height of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_BUILDINGELEMENTPROXY_HEIGHT_BB As String = "DC:QTO:BUILDINGELEMENTPROXY.HEIGHT-BB"

    ''' <summary>
    ''' the thickness of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_BUILDINGELEMENTPROXY_THICKNESS_BB As String = "DC:QTO:BUILDINGELEMENTPROXY.THICKNESS-BB"


    ''' <summary>
    ''' the length dimension of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_FLOWSEGMENT_LENGTH_BB As String = "DC:QTO:FLOWSEGMENT.LENGTH-BB"

    ''' <summary>
    ''' the Height of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_FLOWSEGMENT_HEIGHT_BB As String = "DC:QTO:FLOWSEGMENT.HEIGHT-BB"

    ''' <summary>
    ''' the width of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_FLOWSEGMENT_WIDTH_BB As String = "DC:QTO:FLOWSEGMENT.WIDTH-BB"

    ''' <summary>
    ''' the length dimension of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_COVERING_LENGTH_BB As String = "DC:QTO:COVERING.LENGTH-BB"

    ''' <summary>
    ''' the Height of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_COVERING_HEIGHT_BB As String = "DC:QTO:COVERING.HEIGHT-BB"

    ''' <summary>
    ''' the width of the oriented bounding rectangle
    ''' </summary>
    Public Const KEY_COVERING_WIDTH_BB As String = "DC:QTO:COVERING.WIDTH-BB"


    ''' <summary>
    ''' the reason QTO has failed on object 
    ''' </summary>
    Public Const KEY_ALL_QTO_FAIL_REASON As String = "DC:QTO:ALL.FAIL_REASON"

    ''' <summary>
    ''' Shadow area (without small or other openings)
    ''' </summary>
    Public Const KEY_ALL_SHADOW_AREA_NET As String = "DC:QTO:ALL.AREA-SHADOW-NET"

    ''' <summary>
    ''' Area in the shadow of an element (gross: not deducting openings and small openings)
    ''' </summary>
    Public Const KEY_ALL_SHADOW_AREA_GROSS As String = "DC:QTO:ALL.AREA-SHADOW-GROSS"

    ''' <summary>
    ''' Area of the openings deducted from the net shadow area
    ''' </summary>
    Public Const KEY_ALL_SHADOW_AREA_OPENINGS As String = "DC:QTO:ALL.AREA-SHADOW-OPENINGS"

    ''' <summary>
    ''' Area of the small openings deducted from the net shadow area
    ''' </summary>
    Public Const KEY_ALL_SHADOW_AREA_SMALLOPENINGS As String = "DC:QTO:ALL.AREA-SHADOW-SMALLOPENINGS"

    ''' <summary>
    ''' number of openings detected and deducted from net shadow area
    ''' </summary>
    Public Const KEY_ALL_SHADOW_COUNT_NUMBEROFOPENINGS As String = "DC:QTO:ALL.COUNT-SHADOW-NUMBEROFOPENINGS"

    ''' <summary>
    ''' number of small openings detected and not deducted from net shadow area
    ''' </summary>
    Public Const KEY_ALL_SHADOW_COUNT_NUMBEROFSMALLOPENINGS As String = "DC:QTO:ALL.COUNT-SHADOW-NUMBEROFSMALLOPENINGS"

    ''' <summary>
    ''' Length of the shadow perimeter
    ''' </summary>
    Public Const KEY_ALL_SHADOW_PERIMETER_OUTER As String = "DC:QTO:ALL.PERIMETER-SHADOW-OUTER"

    ''' <summary>
    ''' Length of the opening perimeters (inner edges)
    ''' </summary>
    Public Const KEY_ALL_SHADOW_PERIMETER_INNER As String = "DC:QTO:ALL.PERIMETER-SHADOW-INNER"

    ''' <summary>
    ''' the length of product, based on the oriented bounding box
    ''' </summary>
    Public Const KEY_ALL_LENGTH_BB As String = "DC:QTO:ALL.LENGTH-BB"

    ''' <summary>
    ''' the Height of product, based on the oriented bounding box
    ''' </summary>
    Public Const KEY_ALL_HEIGHT_BB As String = "DC:QTO:ALL.HEIGHT-BB"

    ''' <summary>
    ''' the width of the product, based on the oriented bounding box
    ''' </summary>
    Public Const KEY_ALL_WIDTH_BB As String = "DC:QTO:ALL.WIDTH-BB"


    ''' <summary>
    ''' the total area of all parts
    ''' </summary>
    Public Const KEY_ALL_AREA_TOTAL_NET As String = "DC:QTO:ALL.AREA-TOTAL-NET"

    ''' <summary>
    ''' the Buildingelement Composition Level
    ''' </summary>
    Public Const KEY_ALL_ASSEMBLY_LEVEL As String = "DC:ALL.ASSEMBLY_LEVEL"

End Class
