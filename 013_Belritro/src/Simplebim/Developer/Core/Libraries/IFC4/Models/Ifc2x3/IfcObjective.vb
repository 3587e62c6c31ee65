' Wraps a constraint row with two metric references and two string qualifiers. Each property reads
' and writes one fixed key, and the model constructor attaches the new instance to a table of the
' given model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ExtensionMethods

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public Class IfcObjective
		Inherits IfcConstraint
		Public Sub New(row As Row)
			MyBase.New(row)
		End Sub

		''' <summary>
		''' MyBase.New(True) takes the path that supplies no row, and the table is then attached
		''' with SetTable.
		''' </summary>
		Public Sub New(model As Model)
			MyBase.New(True)
			Dim table As Table = model.Tables(949160)
			Me.SetTable(table, False)
		End Sub

		Public Property BenchmarkValues As IfcMetric
			Get
				Return TryCast(MyBase.Factory.GetWrapper(Me.GetReferencedRow(1282956)), IfcMetric)
			End Get
			Set(value As IfcMetric)
				' The value must not be Nothing, because its Row is read before the reference is
				' stored.
				Me.SetReferencedRow(1282956, value.Row)
			End Set
		End Property
		Public Property ResultValues As IfcMetric
			Get
				Return TryCast(MyBase.Factory.GetWrapper(Me.GetReferencedRow(1283030)), IfcMetric)
			End Get
			Set(value As IfcMetric)
				Me.SetReferencedRow(1283030, value.Row)
			End Set
		End Property
		Public Property ObjectiveQualifier As String
			Get
				Return Me.GetStringValue(949202)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(949202, value)
			End Set
		End Property
		Public Property UserDefinedQualifier As String
			Get
				Return Me.GetStringValue(949282)
			End Get
			Set(value As String)
				Me.SetStringValueIfChanged(949282, value)
			End Set
		End Property

	End Class
End Namespace
