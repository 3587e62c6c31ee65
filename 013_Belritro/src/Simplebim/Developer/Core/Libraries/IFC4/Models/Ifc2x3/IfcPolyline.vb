' Wraps a row as a polyline whose Points are an ordered list of referenced point rows. The getter
' turns the stored rows into IfcCartesianPoint wrappers, and the setter turns wrappers back into
' rows and stores the whole list in one call.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public Class IfcPolyline
        Inherits IfcBoundedCurve

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        '''  <summary> Create a new empty instance of a IfcPolyline </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcPolyline.DefaultTableName)
            SetTable(table, False)
        End Sub

        Public Property Points As List(Of IfcCartesianPoint)
            Get
                ' A new list is built on every read, so changes to the returned list do not reach
                ' the model; to change the stored points, assign a whole list back to the
                ' property.
                Dim result As New List(Of IfcCartesianPoint)
                Dim list = GetReferencedRowList(IfcPolyline.PropDefPoints)
                ' A missing or empty stored list gives an empty result rather than Nothing.
                If (list IsNot Nothing AndAlso list.Count > 0) Then
                    For Each row As Row In list
                        Dim w = Factory.GetWrapper(row)
                        ' Rows that do not wrap as IfcCartesianPoint are skipped while order is
                        ' kept. For example, three stored rows, one of another type, read back as
                        ' two points.
                        If w IsNot Nothing AndAlso TypeOf w Is IfcCartesianPoint Then
                            result.Add(CType(w, IfcCartesianPoint))
                        End If
                    Next
                End If
                Return result
            End Get
            Set(value As List(Of IfcCartesianPoint))
                ' The value and each of its items must not be Nothing, because the loop walks the
                ' list and reads each Row. The stored order follows the order of the list.
                Dim list As New List(Of Row)
                For Each item In value
                    list.Add(item.Row)
                Next
                SetReferencedRowList(IfcPolyline.PropDefPoints, list)
            End Set
        End Property

    End Class
End Namespace
