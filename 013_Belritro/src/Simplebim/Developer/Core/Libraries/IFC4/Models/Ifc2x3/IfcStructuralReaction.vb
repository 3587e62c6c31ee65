' Abstract base for reaction wrappers; the protected dummy constructor lets concrete subclasses
' bind their own tables.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public MustInherit Class IfcStructuralReaction

	Inherits IfcStructuralActivity


	Protected Sub New(row As DataCube.DataModel.Row)
		MyBase.New(row)
	End Sub

	Protected Sub New(dummy As Boolean)
		MyBase.New(dummy)
	End Sub


End Class
End Namespace
