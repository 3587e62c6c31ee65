' Extends the layer assignment wrapper with a LayerStyles list that holds only presentation style
' wrappers. The model constructor goes through the protected Boolean constructor of the parent, so
' it binds this class's own table rather than the parent's.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcPresentationLayerWithStyle
        Inherits IfcPresentationLayerAssignment

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)

            ' Calling the parent's model constructor would bind the parent table first, so the
            ' Boolean constructor is used and the table is set below.
            MyBase.New(True)

            ' For example, the table is looked up under the name IfcPresentationLayerWithStyle.
            Dim oTable As Table = model.Tables.Item(NameOf(IfcPresentationLayerWithStyle))
            Me.SetTable(oTable, False)

        End Sub

        Public Property LayerStyles As List(Of IfcPresentationStyle)
            Get

                Dim oResult As List(Of IfcPresentationStyle) = New List(Of IfcPresentationStyle)

                Dim oRowList As List(Of Row) = Me.GetReferencedRowList(NameOf(LayerStyles))

                If oRowList IsNot Nothing AndAlso oRowList.Count > 0 Then

                    Dim oWrapper As Ifc4Base

                    For Each oCurrent As Row In oRowList
                        oWrapper = Factory.GetWrapper(oCurrent)
                        ' The type test makes the implicit narrowing in Add succeed; a referenced
                        ' row that wraps to another type is dropped rather than throwing.
                        If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcPresentationStyle Then
                            oResult.Add(oWrapper)
                        End If
                    Next

                End If

                Return oResult

            End Get
            Set(ByVal value As List(Of IfcPresentationStyle))

                Dim oList As List(Of Row) = New List(Of Row)

                For Each oCurrent As IfcPresentationStyle In value
                    oList.Add(oCurrent.Row)
                Next

                Me.SetReferencedRowList(NameOf(LayerStyles), oList)

            End Set
        End Property

    End Class

End Namespace
