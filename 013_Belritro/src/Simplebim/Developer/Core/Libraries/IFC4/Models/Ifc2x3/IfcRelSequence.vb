' Wraps a data-cube row as a relation that links two IfcProcess objects and carries a
' sequence-type string, reading and writing through the keyed row accessors inherited from
' IfcRelConnects. You can build it around an existing row, or from a model, which binds it to
' table 185 of that model. The reference getters turn the stored row into a wrapper through
' Factory and return Nothing when that wrapper is not an IfcProcess.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcRelSequence
		Inherits IfcRelConnects

		Public Sub New(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub

		Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
			' Uses the base's Boolean constructor, which takes no row, so the object gets its
			' table only from SetTable below.
			MyBase.New(True)
			Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(185)
			Me.SetTable(table, False)
		End Sub

		#Region "Atributos inversos"

		#End Region

		#Region "Atributos"
		Public Property RelatingProcess() As IfcProcess
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(186))
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcProcess Then
					Return CType(wrapper, IfcProcess)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcProcess)
				' Assigning Nothing throws at value.Row, so nothing is written.
				Me.SetReferencedRow(186, value.Row)
			End Set
		End Property

		Public Property RelatedProcess() As IfcProcess
			Get
				Dim wrapper As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(187))
				If Not wrapper Is Nothing AndAlso TypeOf(wrapper) Is IfcProcess Then
					Return CType(wrapper, IfcProcess)
				Else
					Return Nothing
				End If
			End Get
			Set(value As IfcProcess)
				Me.SetReferencedRow(187, value.Row)
			End Set
		End Property

		Public Property SequenceType() As String
			Get
				Return Me.GetStringValue(188)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(188, value)
			End Set
		End Property

		#End Region

	End Class

End Namespace
