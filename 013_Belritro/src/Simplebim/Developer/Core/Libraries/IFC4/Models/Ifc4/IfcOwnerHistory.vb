' Holds, for one row, two IfcPersonAndOrganization references, two IfcApplication references, two
' strings and two nullable integers. Each reference is stored as a referenced row and rebuilt
' through Factory.GetWrapper on every read. Strings and integers go straight through the base
' accessors. The model constructor calls the parameterless base constructor and binds to
' model.Tables(42).
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.Application.Interfaces

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Partial Public Class IfcOwnerHistory
        Inherits Ifc4Base

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New()
            Dim table As Table = model.Tables(42)
            Me.SetTable(table, False)
        End Sub

        Public Property OwningUser As IfcPersonAndOrganization
            Get
                ' Returns Nothing unless the row under 0 has a wrapper that is an
                ' IfcPersonAndOrganization; LastModifyingUser under 4 works the same way.
                Dim wrapper As Ifc4Base =   Factory.GetWrapper(Me.GetReferencedRow(0))
                If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcPersonAndOrganization) then
                    Return Ctype(wrapper, IfcPersonAndOrganization)
                end if
                Return Nothing
            End Get
            Set(value As IfcPersonAndOrganization)
                ' Every reference setter in this class reads value.Row, so value must not be
                ' Nothing.
                Me.SetReferencedRow(0, value.Row)
            End Set
        End Property

        Public Property OwningApplication As IfcApplication
            Get
                ' OwningApplication under 1 and LastModifyingApplication under 5 accept only
                ' IfcApplication wrappers and return Nothing for anything else.
                Dim wrapper As Ifc4Base =   Factory.GetWrapper(Me.GetReferencedRow(1))
                If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcApplication) then
                    Return Ctype(wrapper, IfcApplication)
                end if
                Return Nothing
            End Get
            Set(value As IfcApplication)
                Me.SetReferencedRow(1, value.Row)
            End Set
        End Property

        Public Property State As String
            Get
                ' State and ChangeAction are free strings under 2 and 6; this class enforces no
                ' allowed set of values.
                Return MyBase.GetStringValue(2)
            End Get
            Set(value As String)
                MyBase.SetStringValueIfChanged(2, value)
            End Set
        End Property

        Public Property ChangeAction As String
            Get
                Return MyBase.GetStringValue(6)
            End Get
            Set(value As String)
                MyBase.SetStringValueIfChanged(6, value)
            End Set
        End Property

        Public Property LastModifiedDate As Integer?
            Get
                ' The integer is stored and returned as is, and no date conversion happens in this
                ' class; Nothing can be written and read back. CreationDate under 7 behaves the
                ' same.
                Return MyBase.GetIntegerValue(3)
            End Get
            Set(value As Integer?)
                MyBase.SetIntegerValueIfChanged(3, value)
            End Set
        End Property

        Public Property LastModifyingUser As IfcPersonAndOrganization
            Get
                Dim wrapper As Ifc4Base =   Factory.GetWrapper(Me.GetReferencedRow(4))
                If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcPersonAndOrganization) then
                    Return Ctype(wrapper, IfcPersonAndOrganization)
                end if
                Return Nothing
            End Get
            Set(value As IfcPersonAndOrganization)
                Me.SetReferencedRow(4, value.Row)
            End Set
        End Property

        Public Property LastModifyingApplication As IfcApplication
            Get
                Dim wrapper As Ifc4Base =   Factory.GetWrapper(Me.GetReferencedRow(5))
                If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcApplication) then
                    Return Ctype(wrapper, IfcApplication)
                end if
                Return Nothing
            End Get
            Set(value As IfcApplication)
                Me.SetReferencedRow(5, value.Row)
            End Set
        End Property

        Public Property CreationDate As Integer?
            Get
                Return MyBase.GetIntegerValue(7)
            End Get
            Set(value As Integer?)
                MyBase.SetIntegerValueIfChanged(7, value)
            End Set
        End Property

    End Class
End Namespace
