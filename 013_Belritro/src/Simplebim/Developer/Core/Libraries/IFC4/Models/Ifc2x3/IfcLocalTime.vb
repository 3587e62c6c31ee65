Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A time measured in hours, minutes, seconds, and fractions of a second.
    ''' Definition from IAI: An IfcLocalTime is an exact instant of a time of day according to a given local time zone. The time zone is represented by the attribute TimeZone, which is measured in hours from the Coordinated Universal Time. TimeZone is optional as the time zone may not be known.
    '''  The Daylight saving offset is an integer number representing the number of hours ahead of the local time zone for which daylight saving is applied (in the European summer typically +1 or +2). If it is absent, then no information about the daylight saving is made available by IfcLocalTime.
    ''' 
    ''' Example of IfcLocalTime
    ''' #15=IFCLOCALTIME(22,00,00.,$,$);               # time 22:00:00 based on no given time zone
    ''' 
    ''' Positive hour and minute values in IfcCoordinatedUniversalTimeOffset are locations to the EAST of the Coordinated Universal Time. Negative values are locations to the WEST.
    ''' </summary>
    ''' <sincever>1.5</sincever>
    Public Class IfcLocalTime
        Inherits Ifc2x3Base

        ''' <summary>
        ''' Wraps an existing row; the attribute getters below read from that row.
        ''' </summary>
        Public Sub New(row As Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Binds the wrapper to the model's IfcLocalTime table instead of to an existing row.
        ''' </summary>
        Public Sub New(model As Simplebim.Developer.Core.DataCube.DataModel.Model)
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcLocalTime)
            SetTable(tbl, False)
        End Sub

        ''' <summary>
        ''' Hour component of the time.
        ''' </summary>
        Public Property HourComponent As Integer?
            Get
                ' For the entity #15=IFCLOCALTIME(22,00,00.,$,$) this reads 22, MinuteComponent
                ' reads 0, SecondComponent reads 0.0, and Zone and DaylightSavingOffset hold no
                ' value.
                Return GetIntegerValue(Ifc2x3AttributeNames.HourComponent)
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged(Ifc2x3AttributeNames.HourComponent, value)
            End Set
        End Property

        ''' <summary>
        ''' Minute component of the time.
        ''' </summary>
        Public Property MinuteComponent As Integer?
            Get
                Return GetIntegerValue(Ifc2x3AttributeNames.MinuteComponent)
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged(Ifc2x3AttributeNames.MinuteComponent, value)
            End Set
        End Property

        ''' <summary>
        ''' Second component of the time.
        ''' </summary>
        Public Property SecondComponent As Double?
            Get
                ' Double rather than Integer so that fractions of a second are kept, e.g. 12.25
                ' seconds.
                Return GetDoubleValue(Ifc2x3AttributeNames.SecondComponent)
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(Ifc2x3AttributeNames.SecondComponent, value)
            End Set
        End Property

        ''' <summary>
        '''  Zone offset based on the coordinated universal time.
        ''' </summary>
        Public Property Zone As IfcCoordinatedUniversalTimeOffset
            Get
                ' An unset reference, or one whose wrapper is not an
                ' IfcCoordinatedUniversalTimeOffset, reads as Nothing instead of throwing.
                Dim obj = Factory.GetWrapper(GetReferencedRow(Ifc2x3AttributeNames.Zone))
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcCoordinatedUniversalTimeOffset Then
                    Return DirectCast(obj, IfcCoordinatedUniversalTimeOffset)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcCoordinatedUniversalTimeOffset)
                ' The value must not be Nothing: value.Row on Nothing throws
                ' NullReferenceException, so this setter cannot clear the zone.
                SetReferencedRow(Ifc2x3AttributeNames.Zone, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Number of hours ahead of the local time zone for which daylight saving is applied.
        ''' </summary>
        ''' <remarks>
        ''' Optional (only used to denote daylight saving).
        ''' </remarks>
        Public Property DaylightSavingOffset As Integer?
            Get
                Return GetIntegerValue(Ifc2x3AttributeNames.DaylightSavingOffset)
            End Get
            Set(value As Integer?)
                ' Whole hours only, e.g. +1 for one hour ahead; Integer? also allows Nothing when
                ' daylight saving is unknown.
                SetIntegerValueIfChanged(Ifc2x3AttributeNames.DaylightSavingOffset, value)
            End Set
        End Property

    End Class
End Namespace
