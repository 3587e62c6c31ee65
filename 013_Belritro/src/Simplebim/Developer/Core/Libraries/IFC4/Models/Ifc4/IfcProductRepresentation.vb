' Abstract wrapper base for product representations, with Name and Description strings and a
' Representations list. The list getter turns referenced rows into wrappers through
' Factory.GetWrapper and keeps only those of type IfcRepresentation. The setter writes back the
' rows of the given wrappers, in order, under the key "Representations".
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcProductRepresentation
        Inherits Ifc4Base

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Subclass model constructors call this so that they can set their own table afterwards;
        ''' the Boolean is ignored.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New()
        End Sub

        Public Property Name As String
            Get
                Return Me.GetStringValue(NameOf(Name))
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged(NameOf(Name), value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return Me.GetStringValue(NameOf(Description))
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged(NameOf(Description), value)
            End Set
        End Property

        Public Property Representations As List(Of IfcRepresentation)
            Get

                ' A new list is returned on each read, empty if there are no referenced rows.
                Dim oResult As List(Of IfcRepresentation) = New List(Of IfcRepresentation)

                Dim oRowList As List(Of Row) = Me.GetReferencedRowList(NameOf(Representations))
                If oRowList IsNot Nothing AndAlso oRowList.Count > 0 Then

                    Dim oWrapper As Ifc4Base

                    For Each oCurrent As Row In oRowList
                        oWrapper = Factory.GetWrapper(oCurrent)
                        ' The type test guards the implicit narrowing in Add; rows that wrap to
                        ' another type, or to Nothing, are left out.
                        If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcRepresentation Then
                            oResult.Add(oWrapper)
                        End If
                    Next

                End If

                Return oResult

            End Get
            Set(ByVal value As List(Of IfcRepresentation))

                ' Value must not be Nothing; each wrapper's Row is copied in list order into the
                ' stored reference list.
                Dim oList As List(Of Row) = New List(Of Row)

                For Each oCurrent As IfcRepresentation In value
                    oList.Add(oCurrent.Row)
                Next

                Me.SetReferencedRowList(NameOf(Representations), oList)

            End Set
        End Property

    End Class

End Namespace
