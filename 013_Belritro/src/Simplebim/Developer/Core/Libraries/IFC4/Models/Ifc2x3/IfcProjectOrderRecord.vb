' Wraps a project order record row. Records is a reference list resolved into
' IfcRelAssignsToProjectOrder wrappers, and PredefinedType is a string column. The model
' constructor binds to the IfcProjectOrderRecord table after the IfcControl flag constructor runs.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    Public Class IfcProjectOrderRecord : Inherits IfcControl


        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub


        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcProjectOrderRecord"), False)
        End Sub


        'Attributes:
        '---------------------
        Public Property Records As List(Of IfcRelAssignsToProjectOrder)
            Get
                ' Each read builds a new list from the stored rows and skips any row that does not
                ' wrap as IfcRelAssignsToProjectOrder. Edits to that list reach the model only
                ' when it is assigned back through the setter.
                Dim list As New List(Of IfcRelAssignsToProjectOrder)
                Dim rows As List(Of DataCube.DataModel.Row) = GetReferencedRowList("Records")
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rr As DataCube.DataModel.Row In rows
                        Dim wr As Ifc2x3Base = Factory.GetWrapper(rr)
                        If wr IsNot Nothing AndAlso TypeOf wr Is IfcRelAssignsToProjectOrder Then
                            list.Add(wr)
                        End If
                    Next
                End If

                Return list
            End Get
            Set(value As List(Of IfcRelAssignsToProjectOrder))
                Dim rrows As New List(Of DataCube.DataModel.Row)
                ' value must not be Nothing. The stored row order follows the list order.
                For Each rr As IfcRelAssignsToProjectOrder In value
                    rrows.Add(rr.Row)
                Next
                SetReferencedRowList("Records", rrows)
            End Set
        End Property


        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

    End Class

End Namespace
