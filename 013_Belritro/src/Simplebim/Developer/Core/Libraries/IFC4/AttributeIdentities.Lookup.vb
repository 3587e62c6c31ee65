Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class AttributeIdentities

    ''' <summary>
    ''' The identity of an IFC4 attribute, by the name the callers give (the table builders,
    ''' the upgrade layer, 017's flat layer): the cube's identity under that key, added with the
    ''' Belritro identification source when the cube does not hold it yet.
    ''' </summary>
    Public Shared Function GetIdentity(attributeIfcName As String, cube As Cube) As SemanticIdentity
        ' Nothing is resolved in this class. The name and cube go straight to
        ' DC.Identities.GetIdentity, and the name is not checked against the constants below, so a
        ' string that is not one of them is passed on all the same.
        Return DC.Identities.GetIdentity(attributeIfcName, cube)
    End Function

    ''' <summary>
    ''' This overload is for callers that hold a Model. It forwards to the Cube overload above, so
    ''' both paths end in the same DC.Identities call and give the same result for the same name and
    ''' cube.
    ''' </summary>
    Public Shared Function GetIdentity(attributeIfcName As String, model As Model) As SemanticIdentity
        ' model.Cube is read before the forward, so passing Nothing for model raises
        ' NullReferenceException here rather than inside the lookup.
        Return GetIdentity(attributeIfcName, model.Cube)
    End Function

    ' The attribute keys Keys lists, each holding its own name.
    Public Const AxisLength_StartSegment As String = "AxisLength_StartSegment"
    ''' <summary>
    ''' Keys builds its list from these constants by name, in the order written there. A constant
    ''' added here shows up in Keys only once it is also written into that list.
    ''' </summary>
    Public Const AxisLength_EndSegment As String = "AxisLength_EndSegment"
    Public Const Axis_Begins As String = "Axis_Begins"
    Public Const Axis_Ends As String = "Axis_Ends"
    Public Const Definition As String = "Definition"
    Public Const Level As String = "Level"
    Public Const BasisAxis As String = "BasisAxis"
    Public Const IxValue As String = "IxValue"
    Public Const Angle As String = "Angle"
    Public Const XDistance As String = "XDistance"
    Public Const YDistance As String = "YDistance"
    Public Const ZDistance As String = "ZDistance"
    Public Const AxisCenter As String = "AxisCenter"
    Public Const AxisDirectionX As String = "AxisDirectionX"
    Public Const AxisDirectionY As String = "AxisDirectionY"
    Public Const AxisDirectionZ As String = "AxisDirectionZ"
    Public Const BeamLength As String = "BeamLength"
    ''' <summary>
    ''' Begins and Ends are different strings from Axis_Begins and Axis_Ends above, so they reach
    ''' GetIdentity as different names.
    ''' </summary>
    Public Const Begins As String = "Begins"
    Public Const BoxLength As String = "BoxLength"
    Public Const BoxWidth As String = "BoxWidth"
    Public Const BoxHeight As String = "BoxHeight"
    Public Const BoxCenter As String = "BoxCenter"
    Public Const BoxAxisDirectionX As String = "BoxAxisDirectionX"
    Public Const BoxAxisDirectionY As String = "BoxAxisDirectionY"
    Public Const BoxAxisDirectionZ As String = "BoxAxisDirectionZ"
    Public Const ColumnLength As String = "ColumnLength"
    Public Const CornersList As String = "CornersList"
    Public Const CurveType As String = "CurveType"
    Public Const Diameter As String = "Diameter"
    Public Const Ends As String = "Ends"
    Public Const ElevationAngle As String = "ElevationAngle"
    Public Const RotationAngle As String = "RotationAngle"
    Public Const ShellShape As String = "ShellShape"
    Public Const TorusCenter As String = "TorusCenter"
    Public Const TorusAxisDirectionX As String = "TorusAxisDirectionX"
    Public Const TorusAxisDirectionY As String = "TorusAxisDirectionY"
    Public Const TorusAxisDirectionZ As String = "TorusAxisDirectionZ"
    Public Const TorusWidth As String = "TorusWidth"
    Public Const TorusHeight As String = "TorusHeight"
    Public Const WallLength As String = "WallLength"
    Public Const SweptSolid As String = "SweptSolid"
    Public Const CrossProfileDef As String = "CrossProfileDef"
    Public Const SweptProfileDefPoint As String = "SweptProfileDefPoint"
    Public Const SweptProfileDefAngle As String = "SweptProfileDefAngle"
    ''' <summary>
    ''' The _1 and _2 suffixes are part of the value, so SweptSolidPoint_1 and SweptSolidPoint_2 are
    ''' two distinct names, as are the two angle keys below them.
    ''' </summary>
    Public Const SweptSolidPoint_1 As String = "SweptSolidPoint_1"
    Public Const SweptSolidPoint_2 As String = "SweptSolidPoint_2"
    Public Const SweptSolidAngle_1 As String = "SweptSolidAngle_1"
    Public Const SweptSolidAngle_2 As String = "SweptSolidAngle_2"
    Public Const DirectionRatioX As String = "DirectionRatioX"
    Public Const DirectionRatioY As String = "DirectionRatioY"
    Public Const DirectionRatioZ As String = "DirectionRatioZ"
    Public Const SolidModel As String = "SolidModel"
    Public Const SolidModelPoint As String = "SolidModelPoint"
    Public Const PolylinPoint As String = "PolylinPoint"
    Public Const LocalPlacement As String = "LocalPlacement"
    Public Const RelativePlacement As String = "RelativePlacement"
    Public Const LocationRatioX As String = "LocationRatioX"
    Public Const LocationRatioY As String = "LocationRatioY"
    Public Const LocationRatioZ As String = "LocationRatioZ"
    ''' <summary>
    ''' These are Const fields, so their values are copied into callers when those callers are
    ''' compiled. A changed value reaches other assemblies only after they are rebuilt.
    ''' </summary>
    Public Const ZDirectionRatioX As String = "ZDirectionRatioX"
    Public Const ZDirectionRatioY As String = "ZDirectionRatioY"
    Public Const ZDirectionRatioZ As String = "ZDirectionRatioZ"
    Public Const XDirectionRatioX As String = "XDirectionRatioX"
    Public Const XDirectionRatioY As String = "XDirectionRatioY"
    Public Const XDirectionRatioZ As String = "XDirectionRatioZ"

End Class
End Namespace
