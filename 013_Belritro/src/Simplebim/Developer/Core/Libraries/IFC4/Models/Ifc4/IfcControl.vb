' Abstract wrapper for control objects that adds an Identification text attribute, read and
' written by attribute name. Subclasses pass either a row or the dummy flag straight through to
' the base.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public MustInherit Class IfcControl
	Inherits IfcObject

#Region "Constructors"
	Protected Sub New(row As Row)
		MyBase.New(row)
	End Sub

	Protected Sub New(dummy As Boolean)
		MyBase.New(dummy)
	End Sub
#End Region

#Region "Properties"
	Public Property Identification As String
		Get
			Return GetStringValue("Identification")
		End Get
		Set(value As String)
			SetStringValueIfChanged("Identification", value)
		End Set
	End Property

#End Region
End Class

End Namespace
