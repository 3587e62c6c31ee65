' Wraps a project row. LongName and Phase are string columns, RepresentationContexts is a
' reference list resolved into IfcRepresentationContext wrappers, and UnitsInContext is a single
' reference to an IfcUnitAssignment. The readers call Factory on the stored rows each time they
' are accessed. The writers store only the Rows of the given wrappers. The model constructor binds
' a new instance to the IfcProject table after the base flag constructor runs.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    Public Class IfcProject : Inherits IfcObject


        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub


        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcProject"), False)
        End Sub


        'Attributes:
        '--------------------
        Public Property LongName As String
            Get
                Return GetStringValue("LongName")
            End Get
            Set(value As String)
                SetStringValueIfChanged("LongName", value)
            End Set
        End Property


        Public Property Phase As String
            Get
                Return GetStringValue("Phase")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Phase", value)
            End Set
        End Property


        Public Property RepresentationContexts As List(Of IfcRepresentationContext)
            Get
                Dim list As New List(Of IfcRepresentationContext)
                Dim rows As List(Of DataCube.DataModel.Row) = GetReferencedRowList("RepresentationContexts")
                ' Example: if the stored rows are A, B and C, and B wraps as some other type, the
                ' result is A, C. Writing that list back would then store only two references and
                ' drop B.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rr As DataCube.DataModel.Row In rows
                        Dim wr As Ifc2x3Base = Factory.GetWrapper(rr)
                        If wr IsNot Nothing AndAlso TypeOf wr Is IfcRepresentationContext Then
                            list.Add(wr)
                        End If
                    Next
                End If

                Return list
            End Get
            Set(value As List(Of IfcRepresentationContext))
                Dim rrows As New List(Of DataCube.DataModel.Row)
                ' A Nothing list fails in this loop, and an empty list stores no contexts.
                For Each rr As IfcRepresentationContext In value
                    rrows.Add(rr.Row)
                Next
                SetReferencedRowList("RepresentationContexts", rrows)
            End Set
        End Property


        Public Property UnitsInContext As IfcUnitAssignment
            Get
                Dim wr As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("UnitsInContext"))
                If wr IsNot Nothing AndAlso TypeOf wr Is IfcUnitAssignment Then
                    Return wr
                End If
                Return Nothing
            End Get
            Set(value As IfcUnitAssignment)
                ' value must not be Nothing, since its Row is read without a check.
                SetReferencedRow("UnitsInContext", value.Row)
            End Set
        End Property

    End Class

End Namespace
