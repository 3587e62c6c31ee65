' Wraps a row of the IfcPerson table and exposes three string attributes and two lists of
' referenced rows. Each list getter reads the stored row references, asks Factory for a wrapper
' for each row and keeps only wrappers of the expected type. Each setter goes the other way: it
' collects the Row of every wrapper and stores the whole list at once. The returned lists are
' fresh copies, so changes to them reach the model only when the list is assigned back through the
' setter.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports System.Linq
Imports System.Collections.Generic

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPerson

        Inherits Ifc2x3Base
#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' No base constructor is named here, unlike the model constructors of most other wrappers,
        ''' so the parameterless constructor of Ifc2x3Base runs before the table is looked up.
        ''' </summary>
        Public Sub New(model As Model)


            Dim table As Table = model.Tables(IFC4.Models.IFC.IfcPerson.TABELNAME)
            Me.SetTable(table, False)

        End Sub

#End Region

#Region "Properties"
        Public Property Id As String
            Get
                Return GetStringValue(IFC4.Models.IFC.IfcPerson.IdAttributeName)
            End Get
            Set(value As String)
                SetStringValueIfChanged(IFC4.Models.IFC.IfcPerson.IdAttributeName, value)
            End Set
        End Property

        Public Property FamilyName As String
            Get
                Return GetStringValue(IFC4.Models.IFC.IfcPerson.FamilyNameAttributeName)
            End Get
            Set(value As String)
                SetStringValueIfChanged(IFC4.Models.IFC.IfcPerson.FamilyNameAttributeName, value)
            End Set
        End Property

        Public Property GivenName As String
            Get
                Return GetStringValue(IFC4.Models.IFC.IfcPerson.GivenNameAttributeName)
            End Get
            Set(value As String)
                SetStringValueIfChanged(IFC4.Models.IFC.IfcPerson.GivenNameAttributeName, value)
            End Set
        End Property

        Public Property Roles As List(Of IfcActorRole)
            Get
                Dim list As New List(Of IfcActorRole)
                Dim rowList As List(Of Row)
                rowList = GetReferencedRowList(IFC4.Models.IFC.IfcPerson.RolesAttributeName)
                ' A missing or empty reference list yields an empty List rather than Nothing, so
                ' callers can loop over the result without a null check.
                If rowList Is Nothing = False AndAlso rowList.Count > 0 Then
                    For Each aRow As Row In rowList
                        Dim theWrapper As Ifc2x3Base = Factory.GetWrapper(aRow)
                        ' Rows that wrap to Nothing or to another type are skipped. With three
                        ' referenced rows, one of which wraps to a type other than IfcActorRole,
                        ' the list has two entries, so reading the list and assigning it back
                        ' drops such rows.
                        If theWrapper Is Nothing = False AndAlso TypeOf theWrapper Is IfcActorRole Then
                            Dim typedWrapper As IfcActorRole = CType(theWrapper, IfcActorRole)
                            list.Add(typedWrapper)
                        End If
                    Next
                End If
                Return list
            End Get
            Set(value As List(Of IfcActorRole))
                Dim rowList As New List(Of Row)
                ' The stored order follows the order of value, and an empty list stores an empty
                ' reference list.
                For Each actorRole As IfcActorRole In value
                    rowList.Add(actorRole.Row)
                Next
                SetReferencedRowList(IFC4.Models.IFC.IfcPerson.RolesAttributeName, rowList)
            End Set
        End Property

        Public Property Addresses As List(Of IfcAddress)
            Get
                Dim list As New List(Of IfcAddress)
                Dim rowList As List(Of Row)
                rowList = GetReferencedRowList(IFC4.Models.IFC.IfcPerson.AddressesAttributeName)
                If rowList Is Nothing = False AndAlso rowList.Count > 0 Then
                    For Each aRow As Row In rowList
                        Dim theWrapper As Ifc2x3Base = Factory.GetWrapper(aRow)
                        ' Same filtering as Roles, here against IfcAddress.
                        If theWrapper Is Nothing = False AndAlso TypeOf theWrapper Is IfcAddress Then
                            Dim typedWrapper As IfcAddress = CType(theWrapper, IfcAddress)
                            list.Add(typedWrapper)
                        End If
                    Next
                End If
                Return list
            End Get
            Set(value As List(Of IfcAddress))
                Dim rowList As New List(Of Row)
                For Each address As IfcAddress In value
                    rowList.Add(address.Row)
                Next
                SetReferencedRowList(IFC4.Models.IFC.IfcPerson.AddressesAttributeName, rowList)
            End Set
        End Property


#End Region
    End Class

End Namespace
