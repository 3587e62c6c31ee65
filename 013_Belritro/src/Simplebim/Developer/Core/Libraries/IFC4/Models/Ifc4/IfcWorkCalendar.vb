' Presents a work calendar record as a typed object whose two time lists are stored as lists of
' row references. Reading a list turns each referenced row into a wrapper through Factory and
' keeps only those that are IfcWorkTime. Writing a list replaces the stored references with the
' rows of the given wrappers, in order.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcWorkCalendar : Inherits IfcControl
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcWorkCalendar"), False)
        End Sub
        Public Property WorkingTimes As List(Of IfcWorkTime)
            Get
                ' A fresh list is built on every read, so adding to or removing from the returned
                ' list changes nothing in the model; assign the edited list back through the
                ' setter.
                Dim lst As New List(Of IfcWorkTime)
                Dim rows As List(Of Row) = GetReferencedRowList("WorkingTimes")
                ' A missing or empty reference list yields an empty list, never Nothing.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rowItem In rows
                        Dim obj As Ifc4Base = Factory.GetWrapper(rowItem)
                        ' Rows that do not wrap to IfcWorkTime are dropped, so the result can be
                        ' shorter than the stored list; for example, three references where one is
                        ' of another type read back as two items.
                        If obj IsNot Nothing AndAlso TypeOf obj Is IfcWorkTime Then
                            lst.Add(DirectCast(obj, IfcWorkTime))
                        End If
                    Next
                End If
                Return lst
            End Get
            Set(ByVal value As List(Of IfcWorkTime))
                Dim rows As New List(Of Row)
                ' value and each of its items must not be Nothing, since the loop enumerates value
                ' and reads obj.Row.
                For Each obj In value
                    rows.Add(obj.Row)
                Next
                Me.SetReferencedRowList("WorkingTimes", rows)
            End Set
        End Property
        ''' <summary>
        ''' Read and stored exactly like WorkingTimes, but under the ExceptionTimes column.
        ''' </summary>
        Public Property ExceptionTimes As List(Of IfcWorkTime)
            Get
                Dim lst As New List(Of IfcWorkTime)
                Dim rows As List(Of Row) = GetReferencedRowList("ExceptionTimes")
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rowItem In rows
                        Dim obj As Ifc4Base = Factory.GetWrapper(rowItem)
                        If obj IsNot Nothing AndAlso TypeOf obj Is IfcWorkTime Then
                            lst.Add(DirectCast(obj, IfcWorkTime))
                        End If
                    Next
                End If
                Return lst
            End Get
            Set(ByVal value As List(Of IfcWorkTime))
                Dim rows As New List(Of Row)
                For Each obj In value
                    rows.Add(obj.Row)
                Next
                Me.SetReferencedRowList("ExceptionTimes", rows)
            End Set
        End Property
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class
End Namespace
