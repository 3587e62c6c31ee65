' Wraps a row of the "IfcEvent" table with three string columns and one reference column. The
' string properties read and write a column by its literal name. EventOccurenceTime turns the
' referenced row into an IfcEventTime through Factory.GetWrapper, and it stores a reference back
' through the Row of that wrapper. The Model constructor binds a new instance to the table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcEvent
    Inherits IfcProcess
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return Me.GetStringValue("PredefinedType")
        End Get
        Set
            Me.SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property EventTriggerType As String
        Get
            Return Me.GetStringValue("EventTriggerType")
        End Get
        Set
            Me.SetStringValueIfChanged("EventTriggerType", Value)
        End Set
    End Property
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property UserDefinedEventTriggerType As String
        Get
            Return Me.GetStringValue("UserDefinedEventTriggerType")
        End Get
        Set
            Me.SetStringValueIfChanged("UserDefinedEventTriggerType", Value)
        End Set
    End Property
    ''' <summary>
    ''' Object.
    ''' </summary>
    Public Property EventOccurenceTime As IfcEventTime
        Get
            ' The getter returns Nothing when no wrapper comes back or when the wrapper is not an
            ' IfcEventTime, so callers must test for Nothing rather than expect a cast error;
            ' because of the TypeOf check, the TryCast below always succeeds.
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow("EventOccurenceTime"))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcEventTime Then
                Return TryCast(wrapper, IfcEventTime)
            Else
                Return Nothing
            End If
        End Get
        Set
            ' Value must not be Nothing, because reading Value.Row on Nothing throws a
            ' NullReferenceException before any reference is stored.
            Me.SetReferencedRow("EventOccurenceTime",Value.Row)
        End Set
    End Property
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables("IfcEvent")
        SetTable(table, False)
    End Sub
End Class
End Namespace
