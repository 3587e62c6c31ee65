' Wraps a compressor type row of the data model as a typed object and exposes its PredefinedType
' as a string.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC.Core
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

	''' <summary>
	''' Normatív definíció: https://standards.buildingsmart.org/IFC/DEV/IFC4/ADD2/HTML/link/ifccompressortype.htm
	''' </summary>
	Public Class IfcCompressorType
		Inherits IfcFlowMovingDeviceType
		Public Sub New(ByVal row As DataCube.DataModel.Row)
			MyBase.New(row)
		End Sub
		Public Sub New(ByVal model As DataCube.DataModel.Model)
			MyBase.New(True)
			' Binding to the model's compressor type table comes after the flag-based base
			' constructor, so the table is set only once base construction is done.
			SetTable(model.Tables(TableNames.IFCCOMPRESSORTYPE), False)
		End Sub

		Public Property PredefinedType() As String
			Get
				Return GetStringValue(PropertyNames.PREDEFINEDTYPE)
			End Get
			Set(ByVal value As String)
				SetStringValueIfChanged(PropertyNames.PREDEFINEDTYPE, value)
			End Set
		End Property

	End Class
End Namespace
