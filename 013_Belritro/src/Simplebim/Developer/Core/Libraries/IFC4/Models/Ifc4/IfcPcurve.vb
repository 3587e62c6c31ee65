' Exposes a model row as an IfcPcurve entity with two single references, a basis surface and a
' reference curve, each read back as a wrapper through the factory.
Option Strict Off
Option Explicit On
Option Infer On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataDictionary

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

	Public Class IfcPcurve
		Inherits IfcCurve

		Public Sub New(row As Row)

			MyBase.New(row)

		End Sub

		Public Sub New(model As Model)

			MyBase.New(True)

			Dim tb As Table = model.Tables(Ifc4TableNames.IfcPcurve)
			SetTable(tb, False)

		End Sub

#Region "Properties"

		Public Property BasisSurface As IfcSurface
			Get
				' Returns Nothing when the factory gives no wrapper or one that is not a surface;
				' the TypeOf check also keeps the implicit narrowing, allowed under Option Strict
				' Off, from failing.
				Dim ifcW As Ifc4Base = Factory.GetWrapper(GetReferencedRow(Ifc4TableFields.IfcPcurveBasisSurface))
				If ifcW IsNot Nothing AndAlso TypeOf ifcW Is IfcSurface Then
					Return ifcW
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcSurface)
				' Only the wrapped Row is stored, so value must not be Nothing; ReferenceCurve has
				' the same rule.
				SetReferencedRow(Ifc4TableFields.IfcPcurveBasisSurface, value.Row)
			End Set
		End Property

		Public Property ReferenceCurve As IfcCurve
			Get
				Dim ifcW As Ifc4Base = Factory.GetWrapper(GetReferencedRow(Ifc4TableFields.IfcPcurveReferenceCurve))
				If ifcW IsNot Nothing AndAlso TypeOf ifcW Is IfcCurve Then
					Return ifcW
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcCurve)
				SetReferencedRow(Ifc4TableFields.IfcPcurveReferenceCurve, value.Row)
			End Set
		End Property

#End Region

	End Class

End Namespace
