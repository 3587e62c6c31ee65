' Wraps a row of the IfcPhysicalComplexQuantity table: a quantity that groups other quantity rows
' and also carries three string attributes. HasQuantities converts each referenced row into a
' wrapper and keeps those that derive from IfcPhysicalQuantity. Because this class derives from
' IfcPhysicalQuantity too, one complex quantity can hold another.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports System.Linq
Imports System.Collections.Generic

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

	Public Class IfcPhysicalComplexQuantity

		Inherits IfcPhysicalQuantity
#Region "Constructors"
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			' This goes through the Boolean constructor of IfcPhysicalQuantity, which ignores its
			' value, before the table is attached.
			MyBase.New(True)


			Dim table As Table = model.Tables(IFC4.Models.IFC.IfcPhysicalComplexQuantity.TABELNAME)
			Me.SetTable(table, False)

		End Sub

#End Region

#Region "Properties"

		Public Property HasQuantities As List(Of IfcPhysicalQuantity)
			Get
				Dim list As New List(Of IfcPhysicalQuantity)
				Dim rowList As List(Of Row)
				rowList = GetReferencedRowList(IFC4.Models.IFC.IfcPhysicalComplexQuantity.HasQuantitiesAttributeName)
				If rowList Is Nothing = False AndAlso rowList.Count > 0 Then
					For Each aRow As Row In rowList
						Dim theWrapper As Ifc2x3Base = Factory.GetWrapper(aRow)
						' The TypeOf check accepts any subclass of IfcPhysicalQuantity. Rows that
						' wrap to anything else are dropped, so reading the list and assigning it
						' back through the setter can shorten the stored list.
						If theWrapper Is Nothing = False AndAlso TypeOf theWrapper Is IfcPhysicalQuantity Then
							Dim typedWrapper As IfcPhysicalQuantity = CType(theWrapper, IfcPhysicalQuantity)
							list.Add(typedWrapper)
						End If
					Next
				End If
				Return list
			End Get
			Set(value As List(Of IfcPhysicalQuantity))
				Dim rowList As New List(Of Row)
				' Only the Row of each quantity is stored, in the order given.
				For Each physicalQuantity As IfcPhysicalQuantity In value
					rowList.Add(physicalQuantity.Row)
				Next
				SetReferencedRowList(IFC4.Models.IFC.IfcPhysicalComplexQuantity.HasQuantitiesAttributeName, rowList)
			End Set
		End Property


		Public Property Discrimination As String
			Get
				Return GetStringValue(IFC4.Models.IFC.IfcPhysicalComplexQuantity.DiscriminationAttributeName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(IFC4.Models.IFC.IfcPhysicalComplexQuantity.DiscriminationAttributeName, value)
			End Set
		End Property


		Public Property Quality As String
			Get
				Return GetStringValue(IFC4.Models.IFC.IfcPhysicalComplexQuantity.QualityAttributeName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(IFC4.Models.IFC.IfcPhysicalComplexQuantity.QualityAttributeName, value)
			End Set
		End Property


		Public Property Usage As String
			Get
				Return GetStringValue(IFC4.Models.IFC.IfcPhysicalComplexQuantity.UsageAttributeName)
			End Get
			Set(value As String)
				SetStringValueIfChanged(IFC4.Models.IFC.IfcPhysicalComplexQuantity.UsageAttributeName, value)
			End Set
		End Property


#End Region
	End Class

End Namespace
