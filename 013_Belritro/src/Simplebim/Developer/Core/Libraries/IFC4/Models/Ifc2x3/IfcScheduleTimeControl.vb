Imports Belritro.Simplebim.Developer.Core.DataCube.TypeEx
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ''' <summary>
    ''' Schedule dates are references to other rows; each date property returns the untyped
    ''' Ifc2x3Base wrapper, so callers cast to the date type they expect.
    ''' </summary>
    Public Class IfcScheduleTimeControl
        Inherits IfcControl

#Region "Constructors"


        ''' <summary>
        ''' Wraps a row that already exists, so every property below reads from and writes to that
        ''' row through the base class helpers.
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' Builds a wrapper for a model rather than for an existing row. The table is looked up by
        ''' the IfcScheduleTimeControl symbol and then bound with SetTable.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Symbol2x3.IfcScheduleTimeControl)
            SetTable(table, False)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' No TryCast here: whatever wrapper the factory builds for the referenced row is returned
        ''' unchanged, of any type.
        ''' </summary>
        Public Property ActualStart As Ifc2x3Base
            Get
                ' Reads the reference stored under the ActualStart symbol and passes that row to
                ' Factory.GetWrapper, so the factory, not this property, decides the returned
                ' object's type.
                Return Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_ActualStart))
            End Get

            Set(value As Ifc2x3Base)
                ' value must not be Nothing; value.Row is read directly, so passing Nothing to
                ' clear a date throws a NullReferenceException.
                SetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_ActualStart, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' EarlyStart and the date properties after it copy ActualStart's pattern. Each getter and
        ''' its setter must name the same Symbol2x3 column, or a date written through one property
        ''' would be read back through another.
        ''' </summary>
        Public Property EarlyStart As Ifc2x3Base
            Get
                Return Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_EarlyStart))
            End Get

            Set(value As Ifc2x3Base)
                ' Like every date setter here, this reads value.Row directly and calls
                ' SetReferencedRow on each assignment. IsCritical and Completion go through the
                ' IfChanged helpers instead.
                SetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_EarlyStart, value.Row)
            End Set
        End Property

        Public Property LateStart As Ifc2x3Base
            Get
                ' LateStart has its own column. Setting EarlyStart leaves the row stored here as
                ' it was.
                Return Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_LateStart))
            End Get

            Set(value As Ifc2x3Base)
                SetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_LateStart, value.Row)
            End Set
        End Property

        Public Property ScheduleStart As Ifc2x3Base
            Get
                ' If x.ScheduleStart = d is assigned, d.Row is stored under this symbol, and this
                ' getter later passes that same stored row to the factory.
                Return Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_ScheduleStart))
            End Get

            Set(value As Ifc2x3Base)
                SetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_ScheduleStart, value.Row)
            End Set
        End Property

        Public Property ActualFinish As Ifc2x3Base
            Get
                ' The finish dates mirror the start dates one for one, each reading its own
                ' symbol.
                Return Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_ActualFinish))
            End Get

            Set(value As Ifc2x3Base)
                SetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_ActualFinish, value.Row)
            End Set
        End Property

        Public Property EarlyFinish As Ifc2x3Base
            Get
                Return Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_EarlyFinish))
            End Get

            Set(value As Ifc2x3Base)
                ' Only the row is stored. Any wrapper state not held in the row is not carried
                ' over by this assignment.
                SetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_EarlyFinish, value.Row)
            End Set
        End Property

        Public Property LateFinish As Ifc2x3Base
            Get
                Return Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_LateFinish))
            End Get

            Set(value As Ifc2x3Base)
                ' Same rule as the other setters: a Nothing value throws before SetReferencedRow
                ' is reached.
                SetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_LateFinish, value.Row)
            End Set
        End Property

        Public Property ScheduleFinish As Ifc2x3Base
            Get
                ' The getter returns Ifc2x3Base, so callers needing a concrete date type must cast
                ' the result themselves.
                Return Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_ScheduleFinish))
            End Get

            Set(value As Ifc2x3Base)
                SetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_ScheduleFinish, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Nullable, so an unset flag can be told apart from False.
        ''' </summary>
        Public Property IsCritical As Boolean?
            Get
                ' Returns Boolean? straight from GetBooleanValue, with no conversion in this
                ' class.
                Return GetBooleanValue(Symbol2x3.netIfcScheduleTimeControl_IsCritical)
            End Get

            Set(value As Boolean?)
                ' Writes through SetBooleanValueIfChanged. Unlike the date setters, it accepts
                ' Nothing because the parameter type is nullable.
                SetBooleanValueIfChanged(Symbol2x3.netIfcScheduleTimeControl_IsCritical, value)
            End Set
        End Property

        Public Property StatusTime As Ifc2x3Base
            Get
                ' StatusTime is a reference like the schedule dates, not a plain value like
                ' IsCritical.
                Return Factory.GetWrapper(GetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_StatusTime))
            End Get

            Set(value As Ifc2x3Base)
                ' Same rule as the other setters: passing Nothing throws, because value.Row is
                ' read here.
                SetReferencedRow(Symbol2x3.netIfcScheduleTimeControl_StatusTime, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Nullable, so Nothing can be told apart from a completion of 0.0.
        ''' </summary>
        Public Property Completion As Double?
            Get
                ' Returns the Double? from GetDoubleValue as is. No range is checked here, so 0.5
                ' and 50.0 both come back unchanged.
                Return GetDoubleValue(Symbol2x3.netIfcScheduleTimeControl_Completion)
            End Get

            Set(value As Double?)
                ' Any Double, including negatives or values above 100, is handed to
                ' SetDoubleValueIfChanged. No bounds are enforced in this class.
                SetDoubleValueIfChanged(Symbol2x3.netIfcScheduleTimeControl_Completion, value)
            End Set
        End Property

#End Region

    End Class

End Namespace
