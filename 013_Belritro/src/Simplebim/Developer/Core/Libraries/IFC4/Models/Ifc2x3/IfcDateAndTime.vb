' Wraps an IfcDateAndTime row that joins a calendar-date wrapper and a local-time wrapper. Each is
' stored as a row reference and resolved through the shared Factory on every read.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDateAndTime
        Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New()
            Dim table As Table = model.Tables(Tables.IfcDateAndTime)
            Me.SetTable(table, False)
        End Sub


        Public Property DateComponent As IfcCalendarDate
            Get
                Dim re As IfcCalendarDate
                Dim w As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcDateAndTime_DateComponent))
                ' A referenced row whose wrapper is not an IfcCalendarDate reads as Nothing. That
                ' is the same result as when no wrapper is returned, so the two cases cannot be
                ' told apart here.
                If w IsNot Nothing AndAlso TypeOf w Is IfcCalendarDate Then
                    re = DirectCast(w, IfcCalendarDate)
                Else
                    re = Nothing
                End If
                Return re
            End Get
            Set(value As IfcCalendarDate)
                Me.SetReferencedRow(Columns.IfcDateAndTime_DateComponent, value.Row)
            End Set
        End Property

        Public Property TimeComponent As IfcLocalTime
            Get
                Dim re As IfcLocalTime
                Dim w As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcDateAndTime_TimeComponent))
                If w IsNot Nothing AndAlso TypeOf w Is IfcLocalTime Then
                    re = DirectCast(w, IfcLocalTime)
                Else
                    re = Nothing
                End If
                Return re
            End Get
            Set(value As IfcLocalTime)
                ' Only the component's row is stored, not the wrapper object. A Nothing value
                ' throws at value.Row.
                Me.SetReferencedRow(Columns.IfcDateAndTime_TimeComponent, value.Row)
            End Set
        End Property

    End Class
End Namespace
