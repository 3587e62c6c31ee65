' Wraps a style assignment row whose only property is Styles, a list of referenced rows presented
' as wrappers. The model constructor binds the table named after this class.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcPresentationStyleAssignment
        Inherits Ifc4Base

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New()

            Dim oTable As Table = model.Tables.Item(NameOf(IfcPresentationStyleAssignment))
            Me.SetTable(oTable, False)

        End Sub

        Public Property Styles As List(Of Ifc4Base)
            Get

                ' Each read returns a new list, so edits to it are lost unless the list is
                ' assigned back.
                Dim oResult As List(Of Ifc4Base) = New List(Of Ifc4Base)

                Dim oRowList As List(Of Row) = Me.GetReferencedRowList(NameOf(Styles))

                If oRowList IsNot Nothing AndAlso oRowList.Count > 0 Then

                    Dim oWrapper As Ifc4Base

                    For Each oCurrent As Row In oRowList
                        oWrapper = Factory.GetWrapper(oCurrent)
                        ' Any non-Nothing wrapper is accepted here, so only rows the factory
                        ' cannot wrap are left out.
                        If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is Ifc4Base Then
                            oResult.Add(oWrapper)
                        End If
                    Next

                End If

                Return oResult

            End Get
            Set(ByVal value As List(Of Ifc4Base))

                ' Rows are stored in the order of the given list; passing Nothing throws in the
                ' For Each.
                Dim oList As List(Of Row) = New List(Of Row)

                For Each oCurrent As Ifc4Base In value
                    oList.Add(oCurrent.Row)
                Next

                Me.SetReferencedRowList(NameOf(Styles), oList)

            End Set
        End Property

    End Class

End Namespace
