' Wraps one row of the IFC4 IfcTaskTime table and holds the scheduling figures of a task. These
' are the schedule, early, late and actual starts, finishes and durations, the floats, a
' criticality flag and a completion value. Each property reads or writes exactly one column
' through a typed base helper. Most values are strings, with one Boolean and one Double. A
' protected Boolean constructor passes its argument on to IfcSchedulingTime, so that subclasses
' can run the same base path and then bind themselves to their own table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTaskTime
    Inherits IfcSchedulingTime

#Region "Constructors"
    ''' <summary>
    ''' Creation inside a model
    ''' </summary>
    ''' <param name="row"></param>

    Public Sub New(row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Convenience method for setting no values
    ''' </summary>
    ''' <param name="dummy">ignored</param>
    Protected Sub New(dummy As Boolean)
        ' IfcTaskTimeRecurring reaches this overload through MyBase.New(True). The argument is
        ' only forwarded to IfcSchedulingTime, so the subclass's own SetTable call decides which
        ' table the instance belongs to.
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' Creation inside a model, convenience.
    ''' </summary>
    ''' <param name="model"></param>
    Public Sub New(model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        ' This is the same Boolean base path as the protected constructor. Afterwards the instance
        ' is bound to the IfcTaskTime table, whereas a subclass built from a model binds to its
        ' own table instead.
        MyBase.New(True)
        'Class initialization code
        Me.SetTable(model.Tables(Ifc4Schema.Ifc4_IfcTaskTime), False)
    End Sub
#End Region

#Region "Class specific code"
#End Region

#Region "Supertype attributes implementation"

#Region "Supertype inverse reference accessors"
#End Region

#Region "Local inverse reference accessors"
#End Region

#End Region

#Region "Class properties"


    ''' <summary>
    ''' The duration type is kept as free text, and no enumeration is enforced on get or set.
    ''' </summary>
    Public Property DurationType As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_DurationType)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_DurationType, value)
        End Set
    End Property

    ''' <summary>
    ''' This duration, like every date, time and duration attribute of this class, is an unparsed
    ''' string. Callers must produce and interpret the text themselves, because no format check
    ''' happens here.
    ''' </summary>
    Public Property ScheduleDuration As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_ScheduleDuration)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_ScheduleDuration, value)
        End Set
    End Property

    ''' <summary>
    ''' Start, finish and duration are separate columns. Nothing here keeps ScheduleStart before
    ''' ScheduleFinish or consistent with ScheduleDuration.
    ''' </summary>
    Public Property ScheduleStart As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_ScheduleStart)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_ScheduleStart, value)
        End Set
    End Property

    Public Property ScheduleFinish As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_ScheduleFinish)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_ScheduleFinish, value)
        End Set
    End Property

    ''' <summary>
    ''' Each early or late setter passes only its own column key, so changing one never recalculates
    ''' the others or the floats.
    ''' </summary>
    Public Property EarlyStart As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_EarlyStart)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_EarlyStart, value)
        End Set
    End Property

    Public Property EarlyFinish As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_EarlyFinish)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_EarlyFinish, value)
        End Set
    End Property

    Public Property LateStart As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_LateStart)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_LateStart, value)
        End Set
    End Property

    Public Property LateFinish As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_LateFinish)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_LateFinish, value)
        End Set
    End Property

    ''' <summary>
    ''' FreeFloat and TotalFloat are stored exactly as given and are not derived here from the early
    ''' and late dates.
    ''' </summary>
    Public Property FreeFloat As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_FreeFloat)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_FreeFloat, value)
        End Set
    End Property

    Public Property TotalFloat As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_TotalFloat)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_TotalFloat, value)
        End Set
    End Property

    ''' <summary>
    ''' Criticality is nullable, so an unset value reads as Nothing rather than False, and it is not
    ''' computed from TotalFloat.
    ''' </summary>
    Public Property IsCritical As System.Nullable(Of Boolean)
        Get
            Return Me.GetBooleanValue(Ifc4Schema.IfcTaskTime_IsCritical)
        End Get
        Set(value As System.Nullable(Of Boolean))
            SetBooleanValueIfChanged(Ifc4Schema.IfcTaskTime_IsCritical, value)
        End Set
    End Property

    ''' <summary>
    ''' StatusTime, the actual values and the remaining time below are again plain strings with no
    ''' parsing.
    ''' </summary>
    Public Property StatusTime As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_StatusTime)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_StatusTime, value)
        End Set
    End Property

    Public Property ActualDuration As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_ActualDuration)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_ActualDuration, value)
        End Set
    End Property

    Public Property ActualStart As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_ActualStart)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_ActualStart, value)
        End Set
    End Property

    Public Property ActualFinish As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_ActualFinish)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_ActualFinish, value)
        End Set
    End Property

    Public Property RemainingTime As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskTime_RemainingTime)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskTime_RemainingTime, value)
        End Set
    End Property

    ''' <summary>
    ''' Completion is the only numeric attribute of the class and travels as a nullable Double. No
    ''' range is enforced here, so any Double, including a negative one, passes through to the row.
    ''' </summary>
    Public Property Completion As System.Nullable(Of System.Double)
        Get
            Return Me.GetDoubleValue(Ifc4Schema.IfcTaskTime_Completion)
        End Get
        Set(value As System.Nullable(Of System.Double))
            SetDoubleValueIfChanged(Ifc4Schema.IfcTaskTime_Completion, value)
        End Set
    End Property

#End Region

End Class
End Namespace
