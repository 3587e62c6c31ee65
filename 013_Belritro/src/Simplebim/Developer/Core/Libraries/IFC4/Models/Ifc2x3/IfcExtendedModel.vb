Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

	Public Class IfcWindow
		Inherits IfcBuildingElement

		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			' The flag-taking base constructor is used with no row, so this object's table comes
			' only from the SetTable call below.
			MyBase.New(True)
			' Each wrapper class looks up its own table by ID; the window table here must match
			' the columns read through this class.
			Dim t As Table = model.Tables(IDs.Window)
			SetTable(t, False)
		End Sub

	End Class

	Public Class IfcWindowLiningProperties
		Inherits IfcPropertySetDefinition

		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			' As with IfcWindow, the table is set only by the SetTable call that follows.
			MyBase.New(True)
			Dim t As Table = model.Tables(Libraries.IFC2x3.EntityKeys.IfcWindowLiningProperties)
			SetTable(t, False)
		End Sub

		''' <summary>
		''' The offset of the first transom relative to the height of the window.
		''' </summary>
		Public Property FirstTransomOffset As System.Nullable(Of Double)
			Get
				Return GetDoubleValue(IDs.WindowLiningProperties.FirstTransomOffset)
			End Get
			Set(ByVal value As System.Nullable(Of Double))
				SetDoubleValueIfChanged(IDs.WindowLiningProperties.FirstTransomOffset, value)
			End Set
		End Property

		''' <summary>
		''' The offset of the second transom relative to the height of the window.
		''' </summary>
		Public Property SecondTransomOffset As System.Nullable(Of Double)
			Get
				Return GetDoubleValue(IDs.WindowLiningProperties.SecondTransomOffset)
			End Get
			Set(ByVal value As System.Nullable(Of Double))
				SetDoubleValueIfChanged(IDs.WindowLiningProperties.SecondTransomOffset, value)
			End Set
		End Property

		''' <summary>
		''' The offset of the first central mullion relative to the width of the window.
		''' </summary>
		Public Property FirstMullionOffset As System.Nullable(Of Double)
			Get
				Return GetDoubleValue(IDs.WindowLiningProperties.FirstMullionOffset)
			End Get
			Set(ByVal value As System.Nullable(Of Double))
				SetDoubleValueIfChanged(IDs.WindowLiningProperties.FirstMullionOffset, value)
			End Set
		End Property

		''' <summary>
		''' The offset of the second central mullion relative to the width of the window.
		''' </summary>
		Public Property SecondMullionOffset As System.Nullable(Of Double)
			Get
				Return GetDoubleValue(IDs.WindowLiningProperties.SecondMullionOffset)
			End Get
			Set(ByVal value As System.Nullable(Of Double))
				SetDoubleValueIfChanged(IDs.WindowLiningProperties.SecondMullionOffset, value)
			End Set
		End Property

		''' <summary>
		''' Specifies how this style of window looks.
		''' </summary>
		Public Property ShapeAspectStyle As IfcShapeAspect
			Get
				' TryCast gives Nothing instead of throwing when the referenced row wraps
				' something other than an IfcShapeAspect.
				Return TryCast(Factory.GetWrapper(GetReferencedRow(IDs.WindowLiningProperties.ShapeAspectStyle)), IfcShapeAspect)
			End Get
			Set(ByVal value As IfcShapeAspect)
				' The value must not be Nothing, since value.Row is read; passing Nothing throws
				' rather than clearing the reference.
				SetReferencedRow(IDs.WindowLiningProperties.ShapeAspectStyle, value.Row)
			End Set
		End Property

	End Class

	Public Class IfcWindowPanelProperties
		Inherits IfcPropertySetDefinition

		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			' As with IfcWindow, the table is set only by the SetTable call that follows.
			MyBase.New(True)
			Dim t As Table = model.Tables(Libraries.IFC2x3.EntityKeys.IfcWindowPanelProperties)
			SetTable(t, False)
		End Sub

		''' <summary>
		''' Determines the operation type of the window.
		''' </summary>
		Public Property OperationType As String
			Get
				Return GetStringValue(IDs.WindowPanelProperties.OperationType)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(IDs.WindowPanelProperties.OperationType, value)
			End Set
		End Property

		''' <summary>
		''' Determines the position of the panel.
		''' </summary>
		Public Property PanelPosition As String
			Get
				Return GetStringValue(IDs.WindowPanelProperties.PanelPosition)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(IDs.WindowPanelProperties.PanelPosition, value)
			End Set
		End Property

		''' <summary>
		''' Specifies how this style of window looks.
		''' </summary>
		Public Property ShapeAspectStyle As IfcShapeAspect
			Get
				' TryCast gives Nothing instead of throwing when the referenced row wraps
				' something other than an IfcShapeAspect.
				Return TryCast(Factory.GetWrapper(GetReferencedRow(IDs.WindowPanelProperties.ShapeAspectStyle)), IfcShapeAspect)
			End Get
			Set(ByVal value As IfcShapeAspect)
				' The value must not be Nothing, since value.Row is read.
				SetReferencedRow(IDs.WindowPanelProperties.ShapeAspectStyle, value.Row)
			End Set
		End Property

	End Class

	Public Class IfcWindowStyle
		Inherits IfcTypeProduct

		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			' As with IfcWindow, the table is set only by the SetTable call that follows.
			MyBase.New(True)
			Dim t As Table = model.Tables(Libraries.IFC2x3.EntityKeys.IfcWindowStyle)
			SetTable(t, False)
		End Sub

		''' <summary>
		''' Identifies the predefined types of window element from which the type required may be set.
		''' </summary>
		Public Property ConstructionType As String
			Get
				Return GetStringValue(IDs.WindowStyle.ConstructionType)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(IDs.WindowStyle.ConstructionType, value)
			End Set
		End Property

		''' <summary>
		''' The operation type that qualifies the type of window element to more detail, if a predefined type is used.
		''' </summary>
		Public Property OperationType As String
			Get
				Return GetStringValue(IDs.WindowStyle.OperationType)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(IDs.WindowStyle.OperationType, value)
			End Set
		End Property

		''' <summary>
		''' Parameter styles take higher precedence than material indicators.
		''' </summary>
		Public Property ParameterTakesPrecedence As System.Nullable(Of Boolean)
			Get
				Return GetBooleanValue(IDs.WindowStyle.ParameterTakesPrecedence)
			End Get
			Set(ByVal value As System.Nullable(Of Boolean))
				SetBooleanValueIfChanged(IDs.WindowStyle.ParameterTakesPrecedence, value)
			End Set
		End Property

		''' <summary>
		''' Parameter styles are resizeable (stretchable).
		''' </summary>
		Public Property Sizeable As System.Nullable(Of Boolean)
			Get
				Return GetBooleanValue(IDs.WindowStyle.Sizeable)
			End Get
			Set(ByVal value As System.Nullable(Of Boolean))
				SetBooleanValueIfChanged(IDs.WindowStyle.Sizeable, value)
			End Set
		End Property

	End Class

	''' <summary>
	''' Only subclasses can construct this, because both constructors are protected. IfcWorkPlan and
	''' IfcWorkSchedule share these WorkControl column IDs while binding to their own tables.
	''' </summary>
	Public MustInherit Class IfcWorkControl
		Inherits IfcControl

		Protected Sub New(row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		''' Passes the flag through to the base constructor, which the subclasses' model
		''' constructors call with True.
		''' </summary>
		Protected Sub New(dummy As Boolean)
			MyBase.New(dummy)
		End Sub

		''' <summary>
		''' An identifer used to qualify the work control
		''' </summary>
		Public Property Identifier As String
			Get
				Return GetStringValue(IDs.WorkControl.Identifier)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(IDs.WorkControl.Identifier, value)
			End Set
		End Property

		''' <summary>
		''' Creation date
		''' </summary>
		Public Property CreationDate As Ifc2x3Base
			Get
				' No type check is made, so the wrapper can be of any type; callers must cast it.
				Return Factory.GetWrapper(GetReferencedRow(IDs.WorkControl.CreationDate))
			End Get
			Set(ByVal value As Ifc2x3Base)
				' The value must not be Nothing, because its Row is read before the reference is
				' stored.
				SetReferencedRow(IDs.WorkControl.CreationDate, value.Row)
			End Set
		End Property

		''' <summary>
		''' List of persons who created.
		''' </summary>
		Public Property Creators As List(Of IfcPerson)
			Get
				' Builds a new list on every read, so adding to or removing from the result does
				' not change the model; assign a list to the setter instead. An absent or empty
				' reference list gives an empty list, never Nothing.
				Dim result As New List(Of IfcPerson)
				Dim list As List(Of Row) = GetReferencedRowList(IDs.WorkControl.Creators)
				If list IsNot Nothing AndAlso list.Count > 0 Then
					For Each r In list
						' Rows whose wrapper is Nothing or not an IfcPerson are skipped, so the
						' result can hold fewer items than the stored list.
						Dim w As Ifc2x3Base = Factory.GetWrapper(r)
						If w IsNot Nothing AndAlso TypeOf w Is IfcPerson Then
							result.Add(CType(w, IfcPerson))
						End If
					Next
				End If
				Return result
			End Get
			Set(ByVal value As List(Of IfcPerson))
				' Order and duplicates of the given list are kept as they are. The value must not
				' be Nothing, since For Each over Nothing throws.
				Dim list As New List(Of Row)
				For Each item As IfcPerson In value
					list.Add(item.Row)
				Next
				SetReferencedRowList(IDs.WorkControl.Creators, list)
			End Set
		End Property

		''' <summary>
		''' Specifies the nature of information held by the work control object.
		''' </summary>
		Public Property Purpose As String
			Get
				Return GetStringValue(IDs.WorkControl.Purpose)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(IDs.WorkControl.Purpose, value)
			End Set
		End Property

		''' <summary>
		''' Start time, scheduled or actual.
		''' </summary>
		Public Property StartTime As Ifc2x3Base
			Get
				' Like CreationDate, this returns any wrapper type without a check.
				Return Factory.GetWrapper(GetReferencedRow(IDs.WorkControl.StartTime))
			End Get
			Set(ByVal value As Ifc2x3Base)
				SetReferencedRow(IDs.WorkControl.StartTime, value.Row)
			End Set
		End Property

		''' <summary>
		''' Finish time, scheduled or actual.
		''' </summary>
		Public Property FinishTime As Ifc2x3Base
			Get
				Return Factory.GetWrapper(GetReferencedRow(IDs.WorkControl.FinishTime))
			End Get
			Set(ByVal value As Ifc2x3Base)
				SetReferencedRow(IDs.WorkControl.FinishTime, value.Row)
			End Set
		End Property

		''' <summary>
		''' Identifies the type of work control from which the type required may be set. It indicates whether the work control is either a normal work control that does not result in a change to the product structure.
		''' </summary>
		Public Property WorkControlType As String
			Get
				Return GetStringValue(IDs.WorkControl.WorkControlType)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(IDs.WorkControl.WorkControlType, value)
			End Set
		End Property

		''' <summary>
		''' The work control type that qualifies the type of work control to more detail, if the predefined type used is USERDEFINED.
		''' </summary>
		Public Property UserDefinedControlType As String
			Get
				Return GetStringValue(IDs.WorkControl.UserDefinedControlType)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(IDs.WorkControl.UserDefinedControlType, value)
			End Set
		End Property

	End Class

	Public Class IfcWorkPlan
		Inherits IfcWorkControl

		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			' Binds to the work plan table, while the properties inherited from IfcWorkControl
			' read WorkControl column IDs.
			MyBase.New(True)
			Dim t As Table = model.Tables(IDs.WorkPlan)
			SetTable(t, False)
		End Sub

	End Class

	Public Class IfcWorkSchedule
		Inherits IfcWorkControl

		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			' Binds to the work schedule table, while the properties inherited from IfcWorkControl
			' read WorkControl column IDs.
			MyBase.New(True)
			Dim t As Table = model.Tables(IDs.WorkSchedule)
			SetTable(t, False)
		End Sub

	End Class

	Public Class IfcZone
		Inherits IfcGroup

		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			' As with IfcWindow, the table is set only by the SetTable call that follows.
			MyBase.New(True)
			Dim t As Table = model.Tables(IDs.Zone)
			SetTable(t, False)
		End Sub

	End Class

	Public Class IfcZShapeProfileDef
		Inherits IfcParameterizedProfileDef

		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Model)
			' As with IfcWindow, the table is set only by the SetTable call that follows.
			MyBase.New(True)
			Dim t As Table = model.Tables(IDs.ZShapeProfileDef)
			SetTable(t, False)
		End Sub

	End Class

End Namespace
