' Wraps one relationship row with two reference fields: a single IfcSystem and a list of
' IfcSpatialElement wrappers. Reads turn the stored row references into wrappers through
' Factory.GetWrapper. Writes store the Row behind each given wrapper, so the row, not the wrapper
' object, is what the model keeps.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcRelServicesBuildings
        Inherits IfcRelConnects

#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' Uses the flag constructor rather than a model one, leaving the choice of table to
            ' the SetTable call below.
            MyBase.New(True)
            Dim t As Table = model.Tables(TABLEID_IfcRelServicesBuildings)
            SetTable(t, False)
        End Sub

#End Region

#Region "Properties"

        Public Property RelatingSystem As IfcSystem
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRelServicesBuildings_RelatingSystem)), IfcSystem)
            End Get
            Set
                ' Value.Row is read directly, so assigning Nothing throws NullReferenceException
                ' instead of clearing the reference.
                SetReferencedRow(FIELDID_IfcRelServicesBuildings_RelatingSystem, Value.Row)
            End Set
        End Property

        Public Property RelatedBuildings As List(Of IfcSpatialElement)
            Get
                ' A fresh list is built on every read, so adding to or removing from the returned
                ' list leaves the model untouched; assign a list back through the setter to change
                ' it.
                Dim list As New List(Of IfcSpatialElement)
                Dim rows = GetReferencedRowList(FIELDID_IfcRelServicesBuildings_RelatedBuildings)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each r In rows
                        Dim w = Factory.GetWrapper(r)
                        ' Rows whose wrapper is Nothing or not an IfcSpatialElement are dropped,
                        ' so the result can be shorter than the stored list; for example, three
                        ' stored rows with one of another type give two items.
                        If w IsNot Nothing AndAlso TypeOf w Is IfcSpatialElement Then
                            list.Add(CType(w, IfcSpatialElement))
                        End If
                    Next
                End If
                Return list
            End Get
            Set
                ' Converts each wrapper back to its Row and hands the whole list over in one call;
                ' a Nothing list or a Nothing element throws.
                Dim list As New List(Of Row)
                For Each v In Value
                    list.Add(v.Row)
                Next
                SetReferencedRowList(FIELDID_IfcRelServicesBuildings_RelatedBuildings, list)
            End Set
        End Property

#End Region

    End Class

End Namespace
