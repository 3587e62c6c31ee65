' Wraps a layer assignment row with Name, Description and Identifier strings and a list of
' assigned items. Each property passes its own name through NameOf as the key to the inherited
' accessors, so renaming a property changes the key it uses. AssignedItems turns referenced rows
' into wrappers through Factory.GetWrapper, and its setter stores the rows of the given wrappers
' in list order.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcPresentationLayerAssignment
        Inherits Ifc4Base

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets a subclass bypass both public constructors and bind its own table afterwards; the
        ''' Boolean is never read.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New()
        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New()

            ' NameOf gives the literal class name, so the new wrapper is bound to the table named
            ' IfcPresentationLayerAssignment.
            Dim oTable As Table = model.Tables.Item(NameOf(IfcPresentationLayerAssignment))
            Me.SetTable(oTable, False)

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

        Public Property AssignedItems As List(Of Ifc4Base)
            Get

                ' A new list is built on every read, so changing the returned list has no effect
                ' until it is assigned back through the setter.
                Dim oResult As List(Of Ifc4Base) = New List(Of Ifc4Base)

                Dim oRowList As List(Of Row) = Me.GetReferencedRowList(NameOf(AssignedItems))

                ' A missing or empty reference list yields an empty list, not Nothing.
                If oRowList IsNot Nothing AndAlso oRowList.Count > 0 Then

                    Dim oWrapper As Ifc4Base

                    For Each oCurrent As Row In oRowList
                        oWrapper = Factory.GetWrapper(oCurrent)
                        ' Rows for which the factory returns Nothing are skipped, so the result
                        ' can hold fewer items than there are referenced rows.
                        If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is Ifc4Base Then
                            oResult.Add(oWrapper)
                        End If
                    Next

                End If

                Return oResult

            End Get
            Set(ByVal value As List(Of Ifc4Base))

                ' Value must not be Nothing, because For Each over Nothing throws; an empty list
                ' stores an empty reference list.
                Dim oList As List(Of Row) = New List(Of Row)

                For Each oCurrent As Ifc4Base In value
                    oList.Add(oCurrent.Row)
                Next

                Me.SetReferencedRowList(NameOf(AssignedItems), oList)

            End Set
        End Property


        Public Property Identifier As String
            Get
                Return Me.GetStringValue(NameOf(Identifier))
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged(NameOf(Identifier), value)
            End Set
        End Property

    End Class

End Namespace
