' Exposes a model row as an IFC4 permeable covering property set: two string attributes, two
' optional measures and one shape aspect reference, each mapped to its own table field through
' base-class helpers.
Option Strict Off
Option Explicit On
Option Infer On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataDictionary

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

	Public Class IfcPermeableCoveringProperties
		Inherits IfcPreDefinedPropertySet

		Public Sub New(row As Row)

			MyBase.New(row)

		End Sub

		Public Sub New(model As Model)

			MyBase.New(True)

			Dim tb As Table = model.Tables(Ifc4TableNames.IfcPermeableCoveringProperties)
			SetTable(tb, False)

		End Sub

#Region "Properties"

		''' <summary>
		''' Operation type and panel position are kept as free strings; no allowed-value check
		''' happens in this class.
		''' </summary>
		Public Property OperationType As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPermeableCoveringPropertiesOperationType)
			End Get
			Set(value As String)
				SetStringValueIfChanged(Ifc4TableFields.IfcPermeableCoveringPropertiesOperationType, value)
			End Set
		End Property

		Public Property PanelPosition As String
			Get
				Return GetStringValue(Ifc4TableFields.IfcPermeableCoveringPropertiesPanelPosition)
			End Get
			Set(value As String)
				SetStringValueIfChanged(Ifc4TableFields.IfcPermeableCoveringPropertiesPanelPosition, value)
			End Set
		End Property

		''' <summary>
		''' Typed as Nullable(Of Double), so a caller can pass Nothing as well as a number; what an
		''' absent value reads back as is decided by GetMeasureValue, and FrameThickness works the
		''' same way.
		''' </summary>
		Public Property FrameDepth As System.Nullable(Of Double)
			Get
				Return GetMeasureValue(Ifc4TableFields.IfcPermeableCoveringPropertiesFrameDepth)
			End Get
			Set(value As System.Nullable(Of Double))
				SetMeasureValueIfChanged(Ifc4TableFields.IfcPermeableCoveringPropertiesFrameDepth, value)
			End Set
		End Property

		Public Property FrameThickness As System.Nullable(Of Double)
			Get
				Return GetMeasureValue(Ifc4TableFields.IfcPermeableCoveringPropertiesFrameThickness)
			End Get
			Set(value As System.Nullable(Of Double))
				SetMeasureValueIfChanged(Ifc4TableFields.IfcPermeableCoveringPropertiesFrameThickness, value)
			End Set
		End Property

		Public Property ShapeAspectStyle As IfcShapeAspect
			Get
				' Returns the wrapper only when it is a shape aspect; no wrapper, or one of
				' another type, gives Nothing.
				Dim ifcW As Ifc4Base = Factory.GetWrapper(GetReferencedRow(Ifc4TableFields.IfcPermeableCoveringPropertiesShapeAspectStyle))
				If ifcW IsNot Nothing AndAlso TypeOf ifcW Is IfcShapeAspect Then
					Return ifcW
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcShapeAspect)
				' value must not be Nothing, since its Row is read; passing Nothing raises an
				' exception before anything is written.
				SetReferencedRow(Ifc4TableFields.IfcPermeableCoveringPropertiesShapeAspectStyle, value.Row)
			End Set
		End Property

#End Region

	End Class

End Namespace
