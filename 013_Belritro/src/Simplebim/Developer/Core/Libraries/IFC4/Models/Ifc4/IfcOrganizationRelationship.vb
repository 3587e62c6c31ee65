' Links one organization to a list of related organizations, on top of
' IfcResourceLevelRelationship, and binds new instances to model.Tables(43). The single link is
' stored as a referenced row under 40 and the list as a row list under 39. Both are turned back
' into IfcOrganization objects through Factory.GetWrapper on each read, and anything of another
' type is dropped.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.Application.Interfaces

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Partial Public Class IfcOrganizationRelationship
        Inherits IfcResourceLevelRelationship

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(43)
            Me.SetTable(table, False)
        End Sub

        Public Property RelatingOrganization As IfcOrganization
            Get
                Dim wrapper As Ifc4Base =   Factory.GetWrapper(Me.GetReferencedRow(40))
                ' Returns Nothing when the referenced row has no wrapper or its wrapper is not an
                ' IfcOrganization.
                If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcOrganization) then
                    Return Ctype(wrapper, IfcOrganization)
                end if
                Return Nothing
            End Get
            Set(value As IfcOrganization)
                ' value must not be Nothing, because its Row is read before SetReferencedRow is
                ' called.
                Me.SetReferencedRow(40, value.Row)
            End Set
        End Property

        Public Property RelatedOrganizations As List(Of IfcOrganization)
            Get
                Dim list As new List(Of IfcOrganization)
                Dim rows As List(Of Row) =  MyBase.GetReferencedRowList(39)
                ' Always returns a fresh list, which is empty when no rows are stored; edits to it
                ' reach the model only when it is assigned back.
                If (rows IsNot Nothing) AndAlso (rows.Count > 0) then
                    For Each row As Row In rows
                        Dim wrapper As Ifc4Base = Factory.GetWrapper(row)
                        If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcOrganization) then
                           list.Add(Ctype(wrapper, IfcOrganization))
                        End If
                    Next
                End If
                Return list
            End Get
            Set(value As List(Of IfcOrganization))
                Dim rows As New List(Of Row)
                For Each item As IfcOrganization In value
                    rows.Add(item.Row)
                Next
                Me.SetReferencedRowList(39, rows)
            End Set
        End Property

    End Class
End Namespace
