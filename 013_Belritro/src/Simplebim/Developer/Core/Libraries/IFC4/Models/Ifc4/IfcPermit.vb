' Exposes a model row as an IFC4 permit control with three string attributes, predefined type,
' status and long description, each tied to one table field.
Option Strict Off
Option Explicit On
Option Infer On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataDictionary

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

	Public Class IfcPermit
		Inherits IfcControl

		Public Sub New(row As Row)

			MyBase.New(row)

		End Sub

		Public Sub New(model As Model)

			MyBase.New(True)

			' The model-based constructor binds the wrapper to the model's permit table, while the
			' row-based one wraps a row that already exists.
			Dim tb As Table = model.Tables(Ifc4TableNames.IfcPermit)
			SetTable(tb, False)

		End Sub

#Region "Properties"

		''' <summary>
		''' Each setter writes only through SetStringValueIfChanged, and each getter returns the
		''' stored string with no parsing or validation in this class.
		''' </summary>
		Public Property PredefinedType As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPermitPredefinedType)
			End Get
			Set(value As String)
				SetStringValueIfChanged(Ifc4TableFields.IfcPermitPredefinedType, value)
			End Set
		End Property

		Public Property Status As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPermitStatus)
			End Get
			Set(value As String)
				SetStringValueIfChanged(Ifc4TableFields.IfcPermitStatus, value)
			End Set
		End Property

		Public Property LongDescription As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPermitLongDescription)
			End Get
			Set(value As String)
				SetStringValueIfChanged(Ifc4TableFields.IfcPermitLongDescription, value)
			End Set
		End Property

#End Region

	End Class

End Namespace
