Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Identities

''' <summary>
''' Holds the cube keys for validation value lists and quantity take-off results, together with the
''' display name and description each key is registered under. The constants are declared in the
''' partial part of this class. This part lists them and registers them in a model on request.
''' </summary>
Public Class Identities


    ''' <summary>
    ''' a collection of the keys in this class
    ''' </summary>
    Public Shared ReadOnly Property Keys As List(Of String)
        Get
            ' A new list is built on every read, so a caller may change the returned list without
            ' affecting other callers, and every read allocates. Each entry here has a matching
            ' Case in GetIdentity, so a loop over Keys never reaches Case Else. The reverse does
            ' not hold. KEY_COL_GROUPGUID, KEY_COL_GROUPCATEGORYCLASSIFICATION and KEY_DOOR_PRM
            ' have cases there but no entry here, so looping over Keys does not register them. A
            ' new key needs both an entry here and a Case in GetIdentity.
            Dim res As New List(Of String) From {
                KEY_TABLE_VALUELISTS,
                KEY_COL_MODELVIEW,
                KEY_COL_TABLEIDENTITY,
                KEY_COL_COLUMNIDENTITY,
                KEY_COL_VALUESTYPE,
                KEY_COL_VALIDATIONTARGET,
                KEY_COL_TEXTVALUES,
                KEY_COL_TEXTOPERATOR,
                KEY_COL_TEXTCASESENSITIVE,
                KEY_COL_EMPTYVALUESOK,
                KEY_COL_REQUIREUNIQUE,
                KEY_WALL_THICKNESS_BB,
                KEY_ALL_AREA_LARGEST_SURFACE_NET,
                KEY_BEAM_LENGTH_BB,
                KEY_BEAM_PROFILE_WIDTH_BB,
                KEY_BEAM_PROFILE_HEIGHT_BB,
                KEY_COLUMN_HEIGHT_BB,
                KEY_COLUMN_PROFILE_WIDTH_BB,
                KEY_COLUMN_PROFILE_DEPTH_BB,
                KEY_COLUMN_AREA_SIDES_NET,
                KEY_WALL_AREA_SIDE_LARGER_NET,
                KEY_WALL_AREA_SIDE_LARGER_GROSS,
                KEY_WALL_AREA_SIDE_SMALLER_NET,
                KEY_WALL_AREA_SIDE_SMALLER_GROSS,
                KEY_WALL_AREA_SIDES_AVERAGE_NET,
                KEY_WALL_AREA_SIDES_AVERAGE_GROSS,
                KEY_WALL_AREA_SIDES_GROSS_BB,
                KEY_WALL_LENGTH_BB,
                KEY_WALL_HEIGHT_BB,
                KEY_WINDOW_AREA_OPENING,
                KEY_WINDOW_AREA_PRODUCT,
                KEY_WINDOW_WIDTH_BB,
                KEY_WINDOW_HEIGHT_BB,
                KEY_WINDOW_OPENING_WIDTH_BB,
                KEY_WINDOW_OPENING_HEIGHT_BB,
                KEY_DOOR_AREA_OPENING,
                KEY_DOOR_AREA_PRODUCT,
                KEY_DOOR_WIDTH_BB,
                KEY_DOOR_HEIGHT_BB,
                KEY_DOOR_OPENING_WIDTH_BB,
                KEY_DOOR_OPENING_HEIGHT_BB,
                KEY_DOOR_FRAME,
                KEY_SLAB_AREA_TOP_NET,
                KEY_SLAB_AREA_SIDES_NET,
                KEY_SLAB_THICKNESS_BB,
                KEY_ROOF_AREA_SIDES_NET,
                KEY_ROOF_THICKNESS_BB,
                KEY_ROOF_PRM,
                KEY_FOOTING_AREA_SIDES_NET,
                KEY_FOOTING_WIDTH_BB,
                KEY_FOOTING_HEIGHT_BB,
                KEY_FOOTING_LENGTH_BB,
                KEY_SPACE_AREA_FLOOR_NET,
                KEY_SPACE_AREA_SIDES_GROSS,
                KEY_SPACE_AREA_OPENINGS,
                KEY_SPACE_AREA_SIDES_NET,
                KEY_SPACE_HEIGHT_BB,
                KEY_SPACE_PERIMETER_GROSS,
                KEY_WINDOW_PRM,
                KEY_WINDOW_FRAME,
                KEY_SLAB_PRM,
                KEY_BEAM_STLWEIGHT,
                KEY_COLUMN_STLWEIGHT,
                KEY_PANEL_STLWEIGHT,
                KEY_RAMP_AREA_TOP_NET,
                KEY_RAMP_AREA_SIDES_NET,
                KEY_RAMPFLIGHT_AREA_TOP_NET,
                KEY_RAMPFLIGHT_AREA_SIDES_NET,
                KEY_BEAM_AREA_SIDES_NET,
                KEY_CURTAIN_WALL_AREA_SIDE_BB,
                KEY_CURTAIN_WALL_LENGTH_BB,
                KEY_CURTAIN_WALL_HEIGHT_BB,
                KEY_CURTAIN_WALL_THICKNESS_BB,
                KEY_STAIR_HEIGHT_BB_ID,
                KEY_STAIRFLIGHT_HEIGHT_BB_ID,
                KEY_BUILDINGELEMENTPROXY_LENGTH_BB,
                KEY_BUILDINGELEMENTPROXY_HEIGHT_BB,
                KEY_BUILDINGELEMENTPROXY_THICKNESS_BB,
                KEY_FLOWSEGMENT_LENGTH_BB,
                KEY_FLOWSEGMENT_HEIGHT_BB,
                KEY_FLOWSEGMENT_WIDTH_BB,
                KEY_COVERING_LENGTH_BB,
                KEY_COVERING_HEIGHT_BB,
                KEY_COVERING_WIDTH_BB,
                KEY_ALL_SHADOW_AREA_GROSS,
                KEY_ALL_SHADOW_AREA_NET,
                KEY_ALL_SHADOW_AREA_OPENINGS,
                KEY_ALL_SHADOW_AREA_SMALLOPENINGS,
                KEY_ALL_SHADOW_COUNT_NUMBEROFOPENINGS,
                KEY_ALL_SHADOW_COUNT_NUMBEROFSMALLOPENINGS,
                KEY_ALL_SHADOW_PERIMETER_OUTER,
                KEY_ALL_SHADOW_PERIMETER_INNER,
                KEY_ALL_LENGTH_BB,
                KEY_ALL_HEIGHT_BB,
                KEY_ALL_WIDTH_BB,
                KEY_ALL_AREA_TOTAL_NET,
                KEY_ALL_ASSEMBLY_LEVEL,
                KEY_ALL_QTO_FAIL_REASON
            }
            ' The list is returned as built. Each entry is written out once, so if two of these
            ' constants held the same string, the list would contain it twice. A caller that
            ' passes each entry to GetIdentity would then add that key on the first call and find
            ' it through Contains on the second, so the cube would still hold one identity for it.
            Return res
        End Get
    End Property


    ''' <summary>
    ''' Returns the identity stored in the model's cube under key, or registers one with the texts
    ''' given below and returns that. A key without a Case here returns Nothing, so callers must
    ''' check the result. A null model throws a NullReferenceException at the first access of
    ''' model.Cube.
    ''' </summary>
    Public Shared Function GetIdentity(key As String, model As Model) As SemanticIdentity
        ' Only the column identity case and the largest-surface case store the Add result in ident
        ' before returning it. All other cases return the Add result directly. Both paths hand the
        ' caller the same object that Add produced, so the variable changes nothing about the
        ' result.
        Dim ident As SemanticIdentity
        ' The lookup must come before any Add, so a key already present in the cube is never added
        ' a second time. Add is reached only for keys the cube lacks.
        If model.Cube.Identities.Contains(key) Then
            ' An existing identity is returned as stored, and the names and descriptions below are
            ' not applied to it. Editing a text here therefore changes only models that register
            ' the key after the edit.
            Return model.Cube.Identities.Item(key)
        Else
            ' Cases match on the whole key string. Several display names repeat across cases, for
            ' instance "Width (Bounding Box, BB)" and "Height (Bounding Box, BB)". This method
            ' tells identities apart only by key, never by display name.
            Select Case key
                ' Most validation column keys are composed from this key's string in the partial
                ' part, so this case covers the common prefix of those keys.
                Case KEY_TABLE_VALUELISTS
                    ' Every Add in this Select receives the key, a display name, a description and
                    ' the result of GetBelritroIdenitificationSource(model), which is called anew
                    ' for each registration.
                    Return model.Cube.Identities.Add(key,
                                                     "Namespace for validation value lists",
                                                     "Valid namespaces containing definitions of validations (table, column, group, items)",
                                                     GetBelritroIdenitificationSource(model))

                ' The display name and description of this case are German, while the other cases
                ' are English. They are stored exactly as written and shown as given.
                Case KEY_COL_MODELVIEW
                    Return model.Cube.Identities.Add(key,
                                                     "Bauteilart",
                                                     "Identifikation der Bauteilart. Wird in den nachfolgenden Auswertungen abgebildet.",
                                                     GetBelritroIdenitificationSource(model))

                ' KEY_COL_COLUMNIDENTITY is fourth in Keys but comes earlier here. For distinct
                ' key strings, the position of a Case in this Select does not change the result.
                ' It only changes how many string comparisons run before the match.
                Case KEY_COL_COLUMNIDENTITY
                    ident = model.Cube.Identities.Add(key,
                                                      "Column Identity",
                                                      "The name of the Column Defintion which is chosen from Items",
                                                      GetBelritroIdenitificationSource(model))
                    ' Returning the held Add result avoids a second lookup through
                    ' model.Cube.Identities.Item right after the registration.
                    Return ident

                ' The value type, target value, value range, operator, case sensitivity,
                ' empty-value and uniqueness cases each register one column of a validation
                ' definition. Their calls have the same shape, so the literals are the only thing
                ' that tells these registrations apart.
                Case KEY_COL_VALUESTYPE
                    Return model.Cube.Identities.Add(key,
                                                     "Value Type",
                                                     "Type of values, this columns may accept",
                                                     GetBelritroIdenitificationSource(model))

                ' The description mentions content or a flag. This case still only registers the
                ' identity and sets no value for any row.
                Case KEY_COL_VALIDATIONTARGET
                    Return model.Cube.Identities.Add(key,
                                                     "Target Value",
                                                     "Content or flag, which must exist or whose value must be set",
                                                     GetBelritroIdenitificationSource(model))

                ' This Add passes only the key, two texts and the source. No data type is given
                ' here, so the "any datatype" in the description is not enforced by this method.
                Case KEY_COL_TEXTVALUES
                    Return model.Cube.Identities.Add(key,
                                                     "Value Range",
                                                     "A list of values of any datatype the value must be member of to pass the validation",
                                                     GetBelritroIdenitificationSource(model))

                ' This case only registers the identity under which an operator would be stored.
                ' How string values are compared is decided elsewhere.
                Case KEY_COL_TEXTOPERATOR
                    Return model.Cube.Identities.Add(key,
                                                     "Comparison Operator",
                                                     "How string values shall be compared",
                                                     GetBelritroIdenitificationSource(model))

                ' The texts of this key, the empty-values key and the unique-value key describe
                ' yes/no settings. They are registered with the same four-argument Add as every
                ' other case, so nothing here limits their stored values to booleans.
                Case KEY_COL_TEXTCASESENSITIVE
                    Return model.Cube.Identities.Add(key,
                                                     "Case Sensitve",
                                                     "Are differences in spelling case relevant",
                                                     GetBelritroIdenitificationSource(model))

                ' This description refers to an empty string. This method does not look at any
                ' value, empty or not. It only stores the text.
                Case KEY_COL_EMPTYVALUESOK
                    Return model.Cube.Identities.Add(key,
                                                     "Empty Values OK",
                                                     "Is the validation ok with an empty string",
                                                     GetBelritroIdenitificationSource(model))

                ' The table identity and column identity cases register parallel texts, each
                ' naming a definition chosen from Items. They differ only in the words Table and
                ' Column, so a change to one wording usually needs the matching change in the
                ' other.
                Case KEY_COL_TABLEIDENTITY
                    Return model.Cube.Identities.Add(key,
                                                     "Table Identity",
                                                     "The name of the Table Defintion which is chosen from Items",
                                                     GetBelritroIdenitificationSource(model))

                ' This case and the next are handled here but are absent from Keys. They are
                ' registered only when a caller asks for them by key.
                Case KEY_COL_GROUPGUID
                    ' The description calls the value a stable GUID ID, but no GUID is created or
                    ' checked here. This case only registers the identity under which such an ID
                    ' would be kept.
                    Return model.Cube.Identities.Add(key,
                                                     "Validation ID",
                                                     "Stable (GUID) ID of the Validation",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_COL_GROUPCATEGORYCLASSIFICATION
                    Return model.Cube.Identities.Add(key,
                                                     "Category (Classification)",
                                                     "Construction Standard Category of the Validation",
                                                     GetBelritroIdenitificationSource(model))
                ' This key is declared after the two group cases in this Select. Unlike them, it
                ' is listed in Keys, so a loop over Keys registers it while skipping the two cases
                ' just above.
                Case KEY_COL_REQUIREUNIQUE
                    Return model.Cube.Identities.Add(key,
                                                     "Require a unique value",
                                                     "Is this value expected to be unique for each row",
                                                     GetBelritroIdenitificationSource(model))

                ' Unlike the wall, slab and other element area keys, this key's texts name no
                ' element type. Its net wording matches the other net area keys, which deduct
                ' openings.
                Case KEY_ALL_AREA_LARGEST_SURFACE_NET
                    ident = model.Cube.Identities.Add(key,
                                                      "Area Largest Side (net)",
                                                      "Area of the largest side (without openings)",
                                                      GetBelritroIdenitificationSource(model))
                    ' As in the column identity case, the held Add result is returned without
                    ' further use.
                    Return ident

                ' The phrase about a negative value along the shorter dimension recurs in several
                ' descriptions: beam length, all three footing measures, wall, curtain wall and
                ' space length or height, and stair and stairflight height. Reword them together
                ' if that convention changes, because users see the texts side by side.
                Case KEY_BEAM_LENGTH_BB
                    ' Beam, wall, curtain wall and footing length all register the display name
                    ' Length (Bounding Box, BB) with the negative-value clause. The generic, flow
                    ' segment and proxy length keys use the same display name with a plain product
                    ' wording, and the covering length key uses it with a covering wording.
                    Return model.Cube.Identities.Add(key,
                                                        "Length (Bounding Box, BB)",
                                                        "Length along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                        GetBelritroIdenitificationSource(model))

                ' Beam profile width registers the same display name as the column profile,
                ' footing, window, door, flow segment, covering and generic width keys. A list of
                ' display names alone therefore cannot tell which element a width belongs to.
                Case KEY_BEAM_PROFILE_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Width (Bounding Box, BB)",
                                                        "Profile Width along bounding plane",
                                                        GetBelritroIdenitificationSource(model))

                ' This description speaks of the profile, while column height and wall height,
                ' under the same display name, describe the element's own extent.
                Case KEY_BEAM_PROFILE_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Height (Bounding Box, BB)",
                                                        "Profile Height along bounding plane",
                                                        GetBelritroIdenitificationSource(model))


                Case KEY_COLUMN_PROFILE_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Width (Bounding Box, BB)",
                                                        "Column Profile Width with respect to bounding dimension (BB)",
                                                        GetBelritroIdenitificationSource(model))

                ' The key name says DEPTH, but the stored display name and description say Height,
                ' so users see this value as Column Profile Height. Code must find it by the key,
                ' as with every case here.
                Case KEY_COLUMN_PROFILE_DEPTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Column Profile Height (Bounding Box, BB)",
                                                        "Column Profile Height with respect to bounding dimension (BB)",
                                                        GetBelritroIdenitificationSource(model))

                ' Column height comes before the two column profile keys in Keys but after them
                ' here. Its description has no negative-value clause, unlike the wall height
                ' description.
                Case KEY_COLUMN_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Height (Bounding Box, BB)",
                                                        "Height along the bounding box dimension (BB)",
                                                        GetBelritroIdenitificationSource(model))

                ' Wall thickness is the first take-off key in Keys and is described as the shorter
                ' bounding dimension. Slab, roof, curtain wall and proxy thickness share this
                ' display name, each with its own description.
                Case KEY_WALL_THICKNESS_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Thickness (Bounding Box, BB)",
                                                     "Thickness based on Bounding Box (Shorter Dimension, BB)",
                                                     GetBelritroIdenitificationSource(model))

                ' The four wall side keys form two pairs, larger side and smaller side. Each pair
                ' has a net version that deducts openings and a gross version that does not. The
                ' two average keys below repeat the same net and gross split.
                Case KEY_WALL_AREA_SIDE_LARGER_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area of larger side",
                                                     "Area of larger side with openings deducted",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_WALL_AREA_SIDE_LARGER_GROSS
                    Return model.Cube.Identities.Add(key,
                                                     "Area of larger side, gross",
                                                     "Area of larger side in full, without deductions",
                                                     GetBelritroIdenitificationSource(model))

                ' The texts name the smaller and larger sides only relative to each other. Nothing
                ' in this method compares the two sides, so that meaning lives only in the texts.
                Case KEY_WALL_AREA_SIDE_SMALLER_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area of smaller side",
                                                     "Area of smaller side with openings deducted",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_WALL_AREA_SIDE_SMALLER_GROSS
                    Return model.Cube.Identities.Add(key,
                                                     "Area of smaller side, gross",
                                                     "Area of smaller side in full, without deductions",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_WALL_AREA_SIDES_AVERAGE_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area, average of larger and smaller side",
                                                     "Average of larger and smaller side with opening deductions",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_WALL_AREA_SIDES_AVERAGE_GROSS
                    Return model.Cube.Identities.Add(key,
                                                     "Area, average of larger and smaller side, gross",
                                                     "Average of larger and smaller side, gross",
                                                     GetBelritroIdenitificationSource(model))

                ' This is the only profile-sides display name without the word net. The slab,
                ' roof, footing, beam, column, ramp, rampflight and space variants all read Area
                ' Profile Sides (net, Bounding Box, BB).
                Case KEY_WALL_AREA_SIDES_GROSS_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Area Profile Sides (Bounding Box, BB)",
                                                        "Area of the profile ends determined as smallest area rectangle (BB)",
                                                        GetBelritroIdenitificationSource(model))

                ' Slab, ramp and rampflight top areas all register Area Top Side (net). Their
                ' descriptions differ only in the element word: deck, ramp or rampflight.
                Case KEY_SLAB_AREA_TOP_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area Top Side (net)",
                                                     "Area of the deck top side (projected shadow 2D) extending the perimeter - openings",
                                                     GetBelritroIdenitificationSource(model))

                ' Slab, roof, footing, beam and column sides register an identical display name
                ' and description, so only the key separates them.
                Case KEY_SLAB_AREA_SIDES_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area Profile Sides (net, Bounding Box, BB)",
                                                     "Sides without openings or top area of bounding box",
                                                     GetBelritroIdenitificationSource(model))
                ' The 30 mm figure is part of the description text only. Nothing in this method
                ' measures or checks a thickness.
                Case KEY_SLAB_THICKNESS_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Thickness (Bounding Box, BB)",
                                                        "Thickness (of bounding box  measurement, smallest dimension still over 30 mm)",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_ROOF_AREA_SIDES_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area Profile Sides (net, Bounding Box, BB)",
                                                     "Sides without openings or top area of bounding box",
                                                     GetBelritroIdenitificationSource(model))
                ' Roof thickness shares its display name with the other thickness keys. Its
                ' description is the only one of them that begins with the element name.
                Case KEY_ROOF_THICKNESS_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Thickness (Bounding Box, BB)",
                                                        "Roof, shortest dimension of profile bounding box",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_FOOTING_AREA_SIDES_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area Profile Sides (net, Bounding Box, BB)",
                                                     "Sides without openings or top area of bounding box",
                                                     GetBelritroIdenitificationSource(model))

                ' All three footing measures carry the negative-value clause and begin with the
                ' word Footing. Their display names match the beam and wall ones, so the key is
                ' the only reliable way to tell them apart.
                Case KEY_FOOTING_LENGTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Length (Bounding Box, BB)",
                                                        "Footing Length along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_FOOTING_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Width (Bounding Box, BB)",
                                                        "Footing Width along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_FOOTING_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Height (Bounding Box, BB)",
                                                        "Footing Height along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                        GetBelritroIdenitificationSource(model))

                ' The curtain wall length and height cases further down register exactly the same
                ' display names and descriptions as this wall length case and the wall height case
                ' that follows.
                Case KEY_WALL_LENGTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Length (Bounding Box, BB)",
                                                        "Length along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_WALL_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Height (Bounding Box, BB)",
                                                        "Height along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                        GetBelritroIdenitificationSource(model))
                ' Curtain wall thickness and building element proxy thickness register identical
                ' display names and descriptions.
                Case KEY_CURTAIN_WALL_THICKNESS_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Thickness (Bounding Box, BB)",
                                                        "Thickness of product, based on the bounding box",
                                                        GetBelritroIdenitificationSource(model))

                ' This description reuses the slab top-area wording (projected shadow 2D,
                ' extending the perimeter, minus openings) for a bounding-box side instead of a
                ' top side.
                Case KEY_CURTAIN_WALL_AREA_SIDE_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Area Bounding Box Side (BB)",
                                                     "Area of the Bounding Box side (projected shadow 2D) extending the perimeter - openings",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_CURTAIN_WALL_LENGTH_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Length (Bounding Box, BB)",
                                                     "Length along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_CURTAIN_WALL_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Height (Bounding Box, BB)",
                                                     "Height along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                     GetBelritroIdenitificationSource(model))

                ' The window cases and the door cases below register identical display names and
                ' descriptions in pairs. Only the key tells which element type a value belongs to.
                Case KEY_WINDOW_AREA_OPENING
                    Return model.Cube.Identities.Add(key, "Area Opening", "Area of the opening based on IfcDefinitionShape", GetBelritroIdenitificationSource(model))

                ' Area Opening and Area Product form a pair for one element, the opening against
                ' the whole product, and both texts cite IfcDefinitionShape. The door pair below
                ' registers the same two texts.
                Case KEY_WINDOW_AREA_PRODUCT
                    Return model.Cube.Identities.Add(key, "Area Product", "Area of the Product based on IfcDefinitionShape", GetBelritroIdenitificationSource(model))

                ' The window and door width and height descriptions are plain bounding-box
                ' wording, without the negative-value clause used for walls, footings and spaces.
                Case KEY_WINDOW_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Width (Bounding Box, BB)",
                                                        "Width based on Bounding Box",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_WINDOW_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Height (Bounding Box, BB)",
                                                        "Height based on Bounding Box",
                                                        GetBelritroIdenitificationSource(model))

                ' The opening width and height keys differ from the plain width and height keys
                ' only by the word Opening in both texts. Windows and doors again register
                ' identical wording.
                Case KEY_WINDOW_OPENING_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Opening Width (Bounding Box, BB)",
                                                        "Opening Width of the Product based on Bounding Box",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_WINDOW_OPENING_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Opening Height (Bounding Box, BB)",
                                                        "Opening Height of the product based on Bounding Box",
                                                        GetBelritroIdenitificationSource(model))

                ' The PRM text is repeated here for window, slab and roof. The door PRM identity
                ' is not added in this method but fetched from the library further down, so its
                ' texts come from there.
                Case KEY_WINDOW_PRM
                    Return model.Cube.Identities.Add(key, "PRM Item", "Equipment required for mobility impaired persons in public-access building", GetBelritroIdenitificationSource(model))

                ' The frame description names both window and door, and KEY_DOOR_FRAME registers
                ' the identical display name and description further down.
                Case KEY_WINDOW_FRAME
                    Return model.Cube.Identities.Add(key, "Frame", "Wood or other construction material forming the outer structural portion of a window or door.", GetBelritroIdenitificationSource(model))

                Case KEY_DOOR_AREA_OPENING
                    Return model.Cube.Identities.Add(key, "Area Opening", "Area of the opening based on IfcDefinitionShape", GetBelritroIdenitificationSource(model))

                Case KEY_DOOR_AREA_PRODUCT
                    Return model.Cube.Identities.Add(key, "Area Product", "Area of the Product based on IfcDefinitionShape", GetBelritroIdenitificationSource(model))

                Case KEY_DOOR_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Width (Bounding Box, BB)",
                                                        "Width based on Bounding Box",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_DOOR_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Height (Bounding Box, BB)",
                                                        "Height based on Bounding Box",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_DOOR_OPENING_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Opening Width (Bounding Box, BB)",
                                                        "Opening Width of the Product based on Bounding Box",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_DOOR_OPENING_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Opening Height (Bounding Box, BB)",
                                                        "Opening Height of the product based on Bounding Box",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_DOOR_FRAME
                    Return model.Cube.Identities.Add(key, "Frame", "Wood or other construction material forming the outer structural portion of a window or door.", GetBelritroIdenitificationSource(model))

                ' This key is last in Keys. A caller that registers in Keys order therefore adds
                ' it after every other take-off key.
                Case KEY_ALL_QTO_FAIL_REASON
                    Return model.Cube.Identities.Add(key, "QTO Failure", "Reason why the failure could not be determined.", GetBelritroIdenitificationSource(model))

                ' The shadow keys form one group: gross area, net area after deducting openings,
                ' the deducted opening and small-opening areas, their counts, and the outer and
                ' inner perimeters. Keys lists gross before net, while this Select tests net
                ' first, which has no effect on the results.
                Case KEY_ALL_SHADOW_AREA_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area",
                                                     "Area in the shadow of a product (including opening deduction)",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_ALL_SHADOW_AREA_GROSS
                    Return model.Cube.Identities.Add(key,
                                                     "Area, gross",
                                                     "Area in the shadow of an Product (not deducting openings and small openings)",
                                                     GetBelritroIdenitificationSource(model))

                ' Both opening-area descriptions refer back to the net shadow area. This method
                ' links them only through their wording and registers each identity on its own,
                ' with no reference between them.
                Case KEY_ALL_SHADOW_AREA_OPENINGS
                    Return model.Cube.Identities.Add(key,
                                                     "Area Openings deducted",
                                                     "Area of the openings deducted from the net shadow area above",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_ALL_SHADOW_AREA_SMALLOPENINGS
                    Return model.Cube.Identities.Add(key,
                                                     "Area Small Openings deducted",
                                                     "Area of the small openings deducted from the net shadow area",
                                                     GetBelritroIdenitificationSource(model))

                ' The two count keys describe numbers of openings rather than areas. They are
                ' registered with the same four-argument call, so only their texts mark them as
                ' counts.
                Case KEY_ALL_SHADOW_COUNT_NUMBEROFOPENINGS
                    Return model.Cube.Identities.Add(key,
                                                     "Number of Openings",
                                                     "Number of openings deducted from the net shadow area",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_ALL_SHADOW_COUNT_NUMBEROFSMALLOPENINGS
                    Return model.Cube.Identities.Add(key,
                                                     "Number of Small Openings",
                                                     "Number of small openings detected and not deducted from the net shadow area",
                                                     GetBelritroIdenitificationSource(model))

                ' Outer perimeter describes the shadow outline and inner perimeter the opening
                ' edges. The inner key's display name reads Opening Perimeter, not Shadow, so it
                ' does not sort among the shadow names.
                Case KEY_ALL_SHADOW_PERIMETER_OUTER
                    Return model.Cube.Identities.Add(key,
                                                     "Perimeter (Shadow, outer)",
                                                     "Length of the shadow perimeter",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_ALL_SHADOW_PERIMETER_INNER
                    Return model.Cube.Identities.Add(key,
                                                     "Opening Perimeter",
                                                     "Length of the opening perimeters (inner edges)",
                                                     GetBelritroIdenitificationSource(model))

                ' The generic length, height and width keys describe the product's bounding box in
                ' plain terms, with no negative-value clause and no element type.
                Case KEY_ALL_LENGTH_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Length (Bounding Box, BB)",
                                                     "Length of product, based on the bounding box",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_ALL_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Height (Bounding Box, BB)",
                                                     "The height of the product, based on the bounding box",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_ALL_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Width (Bounding Box, BB)",
                                                     "The width of the product, based on the bounding box",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_SLAB_PRM
                    Return model.Cube.Identities.Add(key, "PRM Item", "Equipment required for mobility impaired persons in public-access building", GetBelritroIdenitificationSource(model))

                Case KEY_ROOF_PRM
                    Return model.Cube.Identities.Add(key, "PRM Item", "Equipment required for mobility impaired persons in public-access building", GetBelritroIdenitificationSource(model))

                ' Beam, column and panel steel weight register the same name and description under
                ' three keys. Only the key tells which element type a value belongs to.
                Case KEY_BEAM_STLWEIGHT
                    Return model.Cube.Identities.Add(key, "Steel Weight", "The total weight of the object", GetBelritroIdenitificationSource(model))

                Case KEY_COLUMN_STLWEIGHT
                    Return model.Cube.Identities.Add(key, "Steel Weight", "The total weight of the object", GetBelritroIdenitificationSource(model))

                Case KEY_PANEL_STLWEIGHT
                    Return model.Cube.Identities.Add(key, "Steel Weight", "The total weight of the object", GetBelritroIdenitificationSource(model))

                Case KEY_RAMP_AREA_TOP_NET
                    Return model.Cube.Identities.Add(key, "Area Top Side (net)", "Area of the ramp top side (projected shadow 2D) extending the perimeter - openings", GetBelritroIdenitificationSource(model))

                ' The ramp and rampflight sides descriptions extend the shared profile-sides text
                ' with a note that these elements have no real thickness. The note is text only
                ' and changes nothing in how the identity is registered.
                Case KEY_RAMP_AREA_SIDES_NET
                    Return model.Cube.Identities.Add(key, "Area Profile Sides (net, Bounding Box, BB)", "Sides without openings or top area of bounding box as ramps have no real thickness", GetBelritroIdenitificationSource(model))

                Case KEY_RAMPFLIGHT_AREA_TOP_NET
                    Return model.Cube.Identities.Add(key, "Area Top Side (net)", "Area of the rampflight top side (projected shadow 2D) extending the perimeter - openings", GetBelritroIdenitificationSource(model))

                Case KEY_RAMPFLIGHT_AREA_SIDES_NET
                    Return model.Cube.Identities.Add(key, "Area Profile Sides (net, Bounding Box, BB)", "Sides without openings or top area of bounding box as Rampflights have no real thickness", GetBelritroIdenitificationSource(model))

                ' In Keys, beam sides appears well after the other beam keys, while column sides
                ' sits among the column keys. The grouping in Keys has no effect on what
                ' GetIdentity registers for either.
                Case KEY_BEAM_AREA_SIDES_NET
                    Return model.Cube.Identities.Add(key, "Area Profile Sides (net, Bounding Box, BB)", "Sides without openings or top area of bounding box", GetBelritroIdenitificationSource(model))


                Case KEY_COLUMN_AREA_SIDES_NET
                    Return model.Cube.Identities.Add(key, "Area Profile Sides (net, Bounding Box, BB)", "Sides without openings or top area of bounding box", GetBelritroIdenitificationSource(model))

                ' The stair and stairflight keys end in _ID, which the other take-off keys do not.
                ' Lookups compare whole strings, so callers must pass these constants exactly as
                ' declared.
                Case KEY_STAIR_HEIGHT_BB_ID
                    Return model.Cube.Identities.Add(key,
                                                        "Height (Bounding Box, BB)",
                                                        "Height along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_STAIRFLIGHT_HEIGHT_BB_ID
                    Return model.Cube.Identities.Add(key,
                                                        "Height (Bounding Box, BB)",
                                                        "Height along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                        GetBelritroIdenitificationSource(model))


                ' Flow segment, covering and building element proxy each register length, height
                ' and a third measure, width or thickness. All of them use the shared bounding-box
                ' display names with plain descriptions.
                Case KEY_FLOWSEGMENT_LENGTH_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Length (Bounding Box, BB)",
                                                     "Length of product, based on the bounding box",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_FLOWSEGMENT_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Height (Bounding Box, BB)",
                                                     "Height of product, based on the bounding box",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_FLOWSEGMENT_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Width (Bounding Box, BB)",
                                                     "Width of the product, based on the bounding box",
                                                     GetBelritroIdenitificationSource(model))

                ' The covering descriptions name the covering itself, where the flow segment and
                ' proxy descriptions say product.
                Case KEY_COVERING_LENGTH_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Length (Bounding Box, BB)",
                                                     "Length of the covering, based on the bounding box",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_COVERING_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Height (Bounding Box, BB)",
                                                     "Height of the covering, based on the bounding box",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_COVERING_WIDTH_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Width (Bounding Box, BB)",
                                                     "Width of the covering, based on the bounding box",
                                                     GetBelritroIdenitificationSource(model))


                ' The description speaks of a sum over parts, but this method adds no values. It
                ' only registers the identity under which a summed result would be stored.
                Case KEY_ALL_AREA_TOTAL_NET
                    Return model.Cube.Identities.Add(key, "Area, total included parts (net)", "Sum of areas of parts", GetBelritroIdenitificationSource(model))

                Case KEY_BUILDINGELEMENTPROXY_LENGTH_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Length (Bounding Box, BB)",
                                                        "Length of product, based on the bounding box",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_BUILDINGELEMENTPROXY_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Height (Bounding Box, BB)",
                                                        "Height of product, based on the bounding box",
                                                        GetBelritroIdenitificationSource(model))

                Case KEY_BUILDINGELEMENTPROXY_THICKNESS_BB
                    Return model.Cube.Identities.Add(key,
                                                        "Thickness (Bounding Box, BB)",
                                                        "Thickness of product, based on the bounding box",
                                                        GetBelritroIdenitificationSource(model))

                ' Each space key registers its own texts. Only the space sides net key and the
                ' space height key reuse display names that other element types also use.
                Case KEY_SPACE_AREA_FLOOR_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area Floor",
                                                     "Netto area of the space floor",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_SPACE_AREA_SIDES_GROSS
                    Return model.Cube.Identities.Add(key,
                                                     "Area of walls, including openings",
                                                     "Gross area of opening and non-opening facets of the space",
                                                     GetBelritroIdenitificationSource(model))

                ' Both this description and the next start from the gross area including opening
                ' facets and subtract the product shadow area. This one subtracts the shadow
                ' without reveal and the next one with reveal, so the two stored texts differ only
                ' in that word.
                Case KEY_SPACE_AREA_OPENINGS
                    Return model.Cube.Identities.Add(key,
                                                     "Area of walls, opening(s) deducted without reveal",
                                                     "(Gross area including opening facets) minus (product shadowarea without reveal)",
                                                     GetBelritroIdenitificationSource(model))

                ' The display name matches the profile-sides keys of slabs and other elements,
                ' while the description is the space-specific formula of gross area minus shadow.
                ' A user who reads only the name sees a bounding-box side area.
                Case KEY_SPACE_AREA_SIDES_NET
                    Return model.Cube.Identities.Add(key,
                                                     "Area Profile Sides (net, Bounding Box, BB)",
                                                     "(Gross area including opening facets) minus (product shadowarea with reveal)",
                                                     GetBelritroIdenitificationSource(model))

                Case KEY_SPACE_HEIGHT_BB
                    Return model.Cube.Identities.Add(key,
                                                     "Height (Bounding Box, BB)",
                                                     "Height along longer bounding plane dimension (BB) or negative along shorter bounding plane dimension",
                                                     GetBelritroIdenitificationSource(model))

                ' This display name starts in lower case, unlike the other display names in this
                ' Select, and is stored exactly as written.
                Case KEY_SPACE_PERIMETER_GROSS
                    Return model.Cube.Identities.Add(key,
                                                     "perimeter, gross",
                                                     "outer perimeter of the space (bottom area)",
                                                     GetBelritroIdenitificationSource(model))

                ' The door PRM identity is not added here. The library's GetIdentity is called
                ' with the cube and its result is returned as is. The full name is needed because
                ' this class is also called Identities, so a shorter name would resolve to this
                ' class's own GetIdentity.
                Case KEY_DOOR_PRM
                    ' The library result is returned exactly as that call gives it, Nothing
                    ' included. For this key the method never falls back to its own Add.
                    Return Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(KEY_DOOR_PRM, model.Cube)

                ' This key has no QTO segment in its string, unlike the take-off keys above.
                ' Lookups compare the whole string, so that difference is part of the key.
                Case KEY_ALL_ASSEMBLY_LEVEL
                    ' The underscore in the display name Assembly_Level is stored as written. The
                    ' statement that 1 means no parts is description text only, and no value is
                    ' set here.
                    Return model.Cube.Identities.Add(key,
                                                     "Assembly_Level",
                                                     "Dimlessnumber describing unit assembly-level where 1 means no parts",
                                                     GetBelritroIdenitificationSource(model))

                ' Any key not matched above ends here. That includes a string that differs from a
                ' constant by a single character or separator. Nothing is added to the cube, and
                ' the caller receives Nothing.
                Case Else
                    ' Because nothing is added, a second call with the same unknown key runs the
                    ' Contains check again and again returns Nothing.
                    Return Nothing
            End Select
        End If

    End Function


End Class
