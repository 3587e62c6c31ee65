' Exposes a model row as an IFC4 performance history control with two text attributes, life-cycle
' phase and predefined type, each read and written as its own string field.
Option Strict Off
Option Explicit On
Option Infer On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataDictionary

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

	Public Class IfcPerformanceHistory
		Inherits IfcControl

		Public Sub New(row As Row)

			MyBase.New(row)

		End Sub

		Public Sub New(model As Model)

			MyBase.New(True)

			Dim tb As Table = model.Tables(Ifc4TableNames.IfcPerformanceHistory)
			SetTable(tb, False)

		End Sub

#Region "Properties"

		Public Property LifeCyclePhase As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPerformanceHistoryLifeCyclePhase)
			End Get
			Set(value As String)
				' Both setters write through the base-class IfChanged helper rather than an
				' unconditional write; the predefined type stays a plain string and is not checked
				' against allowed values here.
				SetStringValueIfChanged(Ifc4TableFields.IfcPerformanceHistoryLifeCyclePhase, value)
			End Set
		End Property

		Public Property PredefinedType As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPerformanceHistoryPredefinedType)
			End Get
			Set(value As String)
				SetStringValueIfChanged(Ifc4TableFields.IfcPerformanceHistoryPredefinedType, value)
			End Set
		End Property

#End Region

	End Class

End Namespace
