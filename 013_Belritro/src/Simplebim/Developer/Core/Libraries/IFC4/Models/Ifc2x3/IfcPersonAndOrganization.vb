' Wraps a row of the IfcPersonAndOrganization table and links one person row, one organization row
' and a list of actor-role rows. Each single reference is read by fetching the referenced row,
' asking Factory for its wrapper and then checking the wrapper's type; the list uses the same
' conversion for each row. Setters store only the Row behind each wrapper, so the model keeps the
' row reference, not the wrapper object.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports System.Linq
Imports System.Collections.Generic

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcPersonAndOrganization

        Inherits Ifc2x3Base
#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' As in IfcPerson, no base constructor is named, so the parameterless constructor of
        ''' Ifc2x3Base runs; the instance is then bound to the IfcPersonAndOrganization table of the
        ''' given model.
        ''' </summary>
        Public Sub New(model As Model)


            Dim table As Table = model.Tables(IFC4.Models.IFC.IfcPersonAndOrganization.TABELNAME)
            Me.SetTable(table, False)

        End Sub

#End Region

#Region "Properties"
        Public Property ThePerson As IfcPerson
            Get
                Dim theValue As IfcPerson
                Dim internalWrapper As Ifc2x3Base
                internalWrapper = Factory.GetWrapper(GetReferencedRow(IFC4.Models.IFC.IfcPersonAndOrganization.ThePersonAttributeName))

                ' A wrapper of any other type gives Nothing, the same result as an absent
                ' reference.
                If internalWrapper Is Nothing = False AndAlso TypeOf internalWrapper Is IfcPerson Then
                    theValue = CType(internalWrapper, IfcPerson)
                Else
                    theValue = Nothing
                End If

                Return theValue
            End Get
            Set(value As IfcPerson)
                ' The setter reads the Row of the assigned wrapper directly, so it expects a
                ' wrapper object; the wrapper itself is not kept.
                SetReferencedRow(IFC4.Models.IFC.IfcPersonAndOrganization.ThePersonAttributeName, value.Row)
            End Set
        End Property


        Public Property TheOrganization As IfcOrganization
            Get
                Dim theValue As IfcOrganization
                Dim internalWrapper As Ifc2x3Base
                internalWrapper = Factory.GetWrapper(GetReferencedRow(IFC4.Models.IFC.IfcPersonAndOrganization.TheOrganizationAttributeName))

                If internalWrapper Is Nothing = False AndAlso TypeOf internalWrapper Is IfcOrganization Then
                    theValue = CType(internalWrapper, IfcOrganization)
                Else
                    theValue = Nothing
                End If

                Return theValue
            End Get
            Set(value As IfcOrganization)
                SetReferencedRow(IFC4.Models.IFC.IfcPersonAndOrganization.TheOrganizationAttributeName, value.Row)
            End Set
        End Property


        Public Property Roles As List(Of IfcActorRole)
            Get
                Dim list As New List(Of IfcActorRole)
                Dim rowList As List(Of Row)
                rowList = GetReferencedRowList(IFC4.Models.IFC.IfcPersonAndOrganization.RolesAttributeName)
                If rowList Is Nothing = False AndAlso rowList.Count > 0 Then
                    For Each aRow As Row In rowList
                        Dim theWrapper As Ifc2x3Base = Factory.GetWrapper(aRow)
                        ' Role rows whose wrapper is Nothing or not an IfcActorRole are left out,
                        ' so the returned count can be lower than the stored count.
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
                ' The setter replaces the whole role list and there is no way to add a single
                ' role, so adding one means reading the list, appending to it and assigning it
                ' back.
                For Each actorRole As IfcActorRole In value
                    rowList.Add(actorRole.Row)
                Next
                SetReferencedRowList(IFC4.Models.IFC.IfcPersonAndOrganization.RolesAttributeName, rowList)
            End Set
        End Property


#End Region
    End Class

End Namespace
