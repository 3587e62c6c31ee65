' Wraps a cost item row with a text predefined type and two lists of referenced rows: cost values
' and physical quantities. Each list getter turns the referenced rows into wrappers through the
' factory and keeps only those of the expected type. Each setter replaces the stored references
' with the rows behind the given wrappers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCostItem

        Inherits IfcControl

#Region "constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables("IfcCostItem")
            SetTable(table, False)
        End Sub

#End Region

#Region "properties"

        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set
                SetStringValueIfChanged("PredefinedType", Value)
            End Set
        End Property

        Public Property CostValues As List(Of IfcCostValue)
            Get
                Dim ret As New List(Of IfcCostValue)
                ' A fresh list is built on every read, so adding to or removing from the returned
                ' list leaves the stored references unchanged. Assign the property to persist a
                ' change.
                Dim rowList = GetReferencedRowList("CostValues")
                If (Not rowList Is Nothing AndAlso rowList.Count > 0) Then
                    For Each row As Row In rowList
                        Dim wrapper As Ifc4Base = Me.Factory.GetWrapper(row)
                        ' Rows the factory cannot wrap, or that wrap to another type, are dropped
                        ' silently. For example, three referenced rows where one is not a cost
                        ' value give a list of two.
                        If (Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcCostValue) Then
                            ret.Add(wrapper)
                        End If
                    Next
                End If
                Return ret
            End Get
            Set
                Dim rowList As New List(Of Row)
                ' Value must not be Nothing, because For Each over it throws. Rows are passed on
                ' in the order of the items.
                For Each item In Value
                    rowList.Add(item.Row)
                Next
                SetReferencedRowList("CostValues", rowList)
            End Set
        End Property

        Public Property CostQuantities As List(Of IfcPhysicalQuantity)
            Get
                Dim ret As New List(Of IfcPhysicalQuantity)
                Dim rowList = GetReferencedRowList("CostQuantities")
                If (Not rowList Is Nothing AndAlso rowList.Count > 0) Then
                    For Each row As Row In rowList
                        Dim wrapper As Ifc4Base = Me.Factory.GetWrapper(row)
                        ' Uses the same filter as the cost values getter, so a Nothing or empty
                        ' reference list yields an empty list, never Nothing.
                        If (Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcPhysicalQuantity) Then
                            ret.Add(wrapper)
                        End If
                    Next
                End If
                Return ret
            End Get
            Set
                Dim rowList As New List(Of Row)
                For Each item In Value
                    rowList.Add(item.Row)
                Next
                SetReferencedRowList("CostQuantities", rowList)
            End Set
        End Property

#End Region

    End Class
End Namespace
