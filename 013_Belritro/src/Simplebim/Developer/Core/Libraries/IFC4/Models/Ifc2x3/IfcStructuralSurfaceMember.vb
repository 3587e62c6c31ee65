' Wraps a row as a surface structural member with a string predefined type; its protected dummy
' constructor lets the varying subclass bind its own table instead.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStructuralSurfaceMember

	Inherits IfcStructuralMember


	Sub New(row As DataCube.DataModel.Row)
		MyBase.New(row)
	End Sub

	Protected Sub New(dummy As Boolean)
		MyBase.New(dummy)
	End Sub


	Sub New(model As DataCube.DataModel.Model)
		MyBase.New(dummy:=True)
		Dim tb As DataCube.DataModel.Table = model.Tables(Constants.STRUCTURALSURFACEMEMBER)
		SetTable(tb, False)
	End Sub

	''' <summary>
	''' The value is stored as a plain string, and no set of allowed values is checked here.
	''' </summary>
	Public Property PredefinedType() As String
		Get
			Return GetStringValue(Constants.PREDEFINEDTYPE)
		End Get
		Set(value As String)
			SetStringValueIfChanged(Constants.PREDEFINEDTYPE, value)
		End Set
	End Property
End Class
End Namespace
