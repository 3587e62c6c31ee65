' Gathers the attribute identity values of the partial AttributeIdentities class into one ordered,
' read-only list. Callers can then enumerate or search them without naming each shared member.
Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class AttributeIdentities

    ''' <summary>
    ''' Shared, so no instance is needed. Every read runs the getter again and returns a new wrapper
    ''' over a newly built list, so two reads are different objects; cache the result if it is read
    ''' often.
    ''' </summary>
    Public Shared ReadOnly Property Keys As ObjectModel.ReadOnlyCollection(Of String)
        Get
            ' Entries keep the order written below, from AxisLength_StartSegment to
            ' XDirectionRatioZ. AsReadOnly stops callers from adding, removing or replacing
            ' entries, and only that wrapper holds the list.
            Return New List(Of String)({
            AxisLength_StartSegment,
            AxisLength_EndSegment,
            Axis_Begins,
            Axis_Ends,
            Definition,
            Level,
            BasisAxis,
            IxValue,
            Angle,
            XDistance,
            YDistance,
            ZDistance,
            AxisCenter,
            AxisDirectionX,
            AxisDirectionY,
            AxisDirectionZ,
            BeamLength,
            Begins,
            BoxLength,
            BoxWidth,
            BoxHeight,
            BoxCenter,
            BoxAxisDirectionX,
            BoxAxisDirectionY,
            BoxAxisDirectionZ,
            ColumnLength,
            CornersList,
            CurveType,
            Diameter,
            Ends,
            ElevationAngle,
            RotationAngle,
            ShellShape,
            TorusCenter,
            TorusAxisDirectionX,
            TorusAxisDirectionY,
            TorusAxisDirectionZ,
            TorusWidth,
            TorusHeight,
            WallLength,
            SweptSolid,
            CrossProfileDef,
            SweptProfileDefPoint,
            SweptProfileDefAngle,
            SweptSolidPoint_1,
            SweptSolidPoint_2,
            SweptSolidAngle_1,
            SweptSolidAngle_2,
            DirectionRatioX,
            DirectionRatioY,
            DirectionRatioZ,
            SolidModel,
            SolidModelPoint,
            PolylinPoint,
            LocalPlacement,
            RelativePlacement,
            LocationRatioX,
            LocationRatioY,
            LocationRatioZ,
            ZDirectionRatioX,
            ZDirectionRatioY,
            ZDirectionRatioZ,
            XDirectionRatioX,
            XDirectionRatioY,
            XDirectionRatioZ}).AsReadOnly
        End Get
    End Property

End Class
End Namespace
