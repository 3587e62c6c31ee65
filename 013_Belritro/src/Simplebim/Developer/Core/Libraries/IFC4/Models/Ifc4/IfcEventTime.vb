' Wraps a row of the "IfcEventTime" table and exposes four date columns, for the actual, early,
' late and scheduled dates, as plain strings. Nothing here parses or validates them. Each property
' maps to one column name, and the Model constructor binds a new instance to the table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcEventTime
    Inherits IfcSchedulingTime
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property ActualDate As String
        Get
            ' The value comes back as stored text, so comparing or ordering dates is left to the
            ' caller.
            Return Me.GetStringValue("ActualDate")
        End Get
        Set
            Me.SetStringValueIfChanged("ActualDate", Value)
        End Set
    End Property
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property EarlyDate As String
        Get
            Return Me.GetStringValue("EarlyDate")
        End Get
        Set
            Me.SetStringValueIfChanged("EarlyDate", Value)
        End Set
    End Property
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property LateDate As String
        Get
            Return Me.GetStringValue("LateDate")
        End Get
        Set
            Me.SetStringValueIfChanged("LateDate", Value)
        End Set
    End Property
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property ScheduleDate As String
        Get
            Return Me.GetStringValue("ScheduleDate")
        End Get
        Set
            Me.SetStringValueIfChanged("ScheduleDate", Value)
        End Set
    End Property
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables("IfcEventTime")
        SetTable(table, False)
    End Sub
End Class
End Namespace
