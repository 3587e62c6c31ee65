' Wraps an Ifc4Inventory row. Its predefined type and last update date are strings, its
' jurisdiction and two cost values are single referenced rows, and its responsible persons are a
' list of referenced rows. Getters turn rows into wrappers through Factory.GetWrapper. Setters
' read Row from each supplied wrapper, so values passed in must not be Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcInventory
    Inherits IfcGroup
#Region "Constructors"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Me.SetTable(model.Tables("Ifc4Inventory"), False)
    End Sub
#End Region

#Region "Public Properties"
    Public Property PredefinedType() As String
        Get
            Return Me.GetStringValue("PredefinedType")
        End Get
        Set
            Me.SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property

    Public Property Jurisdiction() As Ifc4Base
        Get
            ' Unlike the other references, the jurisdiction is returned as Ifc4Base without a
            ' cast, so callers get whatever wrapper type the factory produces.
            Return Factory.GetWrapper(Me.GetReferencedRow("IfcJurisdictionOf_Inventory_Value"))
        End Get
        Set
            Me.SetReferencedRow("IfcJurisdictionOf_Inventory_Value", Value.Row)
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a fresh list on each call, so adding to or removing from the returned list
    ''' changes nothing. Assign a whole new list to update the references.
    ''' </summary>
    Public Property ResponsiblePersons() As List(Of IfcPerson)
        Get
            Dim list = New List(Of IfcPerson)()
            Dim rows As List(Of Row) = GetReferencedRowList("IfcResponsiblePersons_Inventory_Values")

            If rows IsNot Nothing AndAlso rows.Count > 0 Then

                For Each row As Row In rows
                    ' Rows whose wrapper is not an IfcPerson are dropped, so the result can be
                    ' shorter than the stored row list. A missing or empty row list yields an
                    ' empty list.
                    Dim wrapper = TryCast(Factory.GetWrapper(row), IfcPerson)

                    If wrapper IsNot Nothing Then
                        list.Add(wrapper)
                    End If
                Next
            End If

            Return list
        End Get
        Set
            Dim list = New List(Of Row)()

            For Each e As IfcPerson In Value

                list.Add(e.Row)
            Next

            Me.SetReferencedRowList("IfcResponsiblePersons_Inventory_Values", list)
        End Set
    End Property

    Public Property LastUpdateDate() As String
        Get
            Return Me.GetStringValue("LastUpdateDate")
        End Get
        Set
            Me.SetStringValueIfChanged("LastUpdateDate", Value)
        End Set
    End Property

    Public Property CurrentValue() As IfcCostValue
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("IfcCurrentValue_Inventory_Value")), IfcCostValue)
        End Get
        Set
            Me.SetReferencedRow("IfcCurrentValue_Inventory_Value", Value.Row)
        End Set
    End Property

    Public Property OriginalValue() As IfcCostValue
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("IfcOriginalValue_Inventory_Value")), IfcCostValue)
        End Get
        Set
            Me.SetReferencedRow("IfcOriginalValue_Inventory_Value", Value.Row)
        End Set
    End Property
#End Region

End Class
End Namespace
