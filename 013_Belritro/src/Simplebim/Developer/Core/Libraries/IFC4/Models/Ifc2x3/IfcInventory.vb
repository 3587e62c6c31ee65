' Exposes an IfcInventory row as typed properties: one string column plus references to other
' rows, some single and one a list. Getters turn stored rows back into wrapper objects through
' Factory.GetWrapper. Typed getters also check the wrapper's type before returning it. Setters
' store only each wrapper's Row. An instance either wraps an existing Row or is bound to the
' model's "IfcInventory" table after the base constructor runs with True.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcInventory
    Inherits IfcGroup
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables("IfcInventory")
        Me.SetTable(table, False)
    End Sub
     Public Property InventoryType As String
        Get
            Return MyBase.GetStringValue("InventoryType")
        End Get
        Set(value As String)
            MyBase.SetStringValueIfChanged("InventoryType", value)
        End Set
    End Property
     ''' <summary>
     ''' The getter returns whatever the factory gives, typed only as Ifc2x3Base, so callers check
     ''' its concrete type themselves. The setter reads value.Row, so passing Nothing raises a
     ''' NullReferenceException instead of clearing the reference.
     ''' </summary>
     Public Property Jurisdiction As Ifc2x3Base
        Get
            Return Factory.GetWrapper(MyBase.GetReferencedRow("Jurisdiction"))
        End Get
        Set(value As Ifc2x3Base)
            MyBase.SetReferencedRow("Jurisdiction", value.Row)
        End Set
    End Property
     Public Property ResponsiblePersons As List(Of IfcPerson)
        Get
            ' A fresh list is built on each read. Rows that wrap to Nothing or to a type other
            ' than IfcPerson are dropped, so three stored rows with one non-person give two items.
            ' Editing the returned list does not change the model; assign it back through the
            ' setter.
            Dim entities As New List(Of IfcPerson)
            Dim rows As List(Of Row) = MyBase.GetReferencedRowList("ResponsiblePersons")
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each row As Row In rows
                    Dim entity As Ifc2x3Base = Factory.GetWrapper(row)
                    If entity IsNot Nothing AndAlso TypeOf entity Is IfcPerson Then
                        entities.Add(CType(entity, IfcPerson))
                    End If
                Next
            End If
            ' Reached with an empty list when the stored row list is Nothing or empty, so callers
            ' never get Nothing here.
            Return entities
        End Get
        Set(value As List(Of IfcPerson))
            ' Replaces the stored list with each person's Row in the given order; a Nothing list
            ' fails in For Each.
            Dim rows As New List(Of Row)
            For Each entity In value
                rows.Add(entity.Row)
            Next
            MyBase.SetReferencedRowList("ResponsiblePersons", rows)
        End Set
    End Property
    Public Property LastUpdateDate As IfcCalendarDate
        Get
            ' Yields Nothing, rather than throwing, when no row is referenced or the row wraps to
            ' something other than IfcCalendarDate.
            Dim entity As Ifc2x3Base = Factory.GetWrapper(MyBase.GetReferencedRow("LastUpdateDate"))
            If entity IsNot Nothing AndAlso TypeOf entity Is IfcCalendarDate Then
                Return CType(entity, IfcCalendarDate)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcCalendarDate)
            MyBase.SetReferencedRow("LastUpdateDate", value.Row)
        End Set
    End Property
    Public Property CurrentValue As IfcCostValue
        Get
            ' Same type-checked pattern as LastUpdateDate: a referenced row that is not an
            ' IfcCostValue reads as Nothing.
            Dim entity As Ifc2x3Base = Factory.GetWrapper(MyBase.GetReferencedRow("CurrentValue"))
            If entity IsNot Nothing AndAlso TypeOf entity Is IfcCostValue Then
                Return CType(entity, IfcCostValue)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcCostValue)
            MyBase.SetReferencedRow("CurrentValue", value.Row)
        End Set
    End Property
    Public Property OriginalValue As IfcCostValue
        Get
            ' Kept separate from CurrentValue: each reads and writes its own "OriginalValue" or
            ' "CurrentValue" column, even though both hold IfcCostValue references.
            Dim entity As Ifc2x3Base = Factory.GetWrapper(MyBase.GetReferencedRow("OriginalValue"))
            If entity IsNot Nothing AndAlso TypeOf entity Is IfcCostValue Then
                Return CType(entity, IfcCostValue)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcCostValue)
            MyBase.SetReferencedRow("OriginalValue", value.Row)
        End Set
    End Property
End Class
End Namespace
