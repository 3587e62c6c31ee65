' Presents one organization row as typed properties: three strings and two lists of referenced
' objects. The string properties pass straight through to the base accessors. The list properties
' convert between stored row lists and wrapper objects made by Factory.GetWrapper, and the lists
' are rebuilt on every read. A change to a list therefore reaches the model only when a whole list
' is assigned back.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.Application.Interfaces

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Partial Public Class IfcOrganization
        Inherits Ifc4Base

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            ' Unlike most wrappers here, the base constructor is called with no arguments; the
            ' instance is then bound to model.Tables(41).
            MyBase.New()
            Dim table As Table = model.Tables(41)
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' The three string properties pass the negative keys -1, -2 and -3 to the base accessors
        ''' exactly as given.
        ''' </summary>
        Public Property Identification As String
            Get
                Return MyBase.GetStringValue(-1)
            End Get
            Set(value As String)
                MyBase.SetStringValueIfChanged(-1, value)
            End Set
        End Property

        Public Property Name As String
            Get
                Return MyBase.GetStringValue(-2)
            End Get
            Set(value As String)
                MyBase.SetStringValueIfChanged(-2, value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return MyBase.GetStringValue(-3)
            End Get
            Set(value As String)
                MyBase.SetStringValueIfChanged(-3, value)
            End Set
        End Property

        Public Property Roles As List(Of IfcActorRole)
            Get
                Dim list As new List(Of IfcActorRole)
                Dim rows As List(Of Row) =  MyBase.GetReferencedRowList(17)
                ' A Nothing or empty row list yields an empty list, never Nothing.
                If (rows IsNot Nothing) AndAlso (rows.Count > 0) then
                    For Each row As Row In rows
                        Dim wrapper As Ifc4Base = Factory.GetWrapper(row)
                        ' Rows with no wrapper, or with a wrapper that is not an IfcActorRole, are
                        ' dropped: three stored rows with one IfcAddress among them give a list of
                        ' two.
                        If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcActorRole) then
                           list.Add(Ctype(wrapper, IfcActorRole))
                        End If
                    Next
                End If
                Return list
            End Get
            Set(value As List(Of IfcActorRole))
                ' value and each of its items must not be Nothing, because each item's Row is
                ' read; an empty list stores an empty row list under 17.
                Dim rows As New List(Of Row)
                For Each item As IfcActorRole In value
                    rows.Add(item.Row)
                Next
                Me.SetReferencedRowList(17, rows)
            End Set
        End Property

        Public Property Addresses As List(Of IfcAddress)
            Get
                Dim list As new List(Of IfcAddress)
                ' Built the same way as Roles, from the row list under 18, keeping only IfcAddress
                ' wrappers.
                Dim rows As List(Of Row) =  MyBase.GetReferencedRowList(18)
                If (rows IsNot Nothing) AndAlso (rows.Count > 0) then
                    For Each row As Row In rows
                        Dim wrapper As Ifc4Base = Factory.GetWrapper(row)
                        If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcAddress) then
                           list.Add(Ctype(wrapper, IfcAddress))
                        End If
                    Next
                End If
                Return list
            End Get
            Set(value As List(Of IfcAddress))
                Dim rows As New List(Of Row)
                For Each item As IfcAddress In value
                    rows.Add(item.Row)
                Next
                Me.SetReferencedRowList(18, rows)
            End Set
        End Property

    End Class
End Namespace
