' Wraps a row of the "IfcEventType" table with the same three string columns as IfcEvent but
' without the EventOccurenceTime reference. Each property reads or writes one column by its
' literal name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcEventType
    Inherits IfcTypeProcess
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
            ' This column is separate from EventTriggerType; nothing here links the two or checks
            ' one against the other.
            Return Me.GetStringValue("UserDefinedEventTriggerType")
        End Get
        Set
            Me.SetStringValueIfChanged("UserDefinedEventTriggerType", Value)
        End Set
    End Property
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables("IfcEventType")
        SetTable(table, False)
    End Sub
End Class
End Namespace
