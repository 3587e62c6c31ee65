Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Abstract with no table lookup of its own. It is built only from a row or through the protected
''' Boolean overload.
''' </summary>
Public MustInherit Class IfcStructuralMember
	Inherits IfcStructuralItem

	#Region "Constructors"

	''' <summary>
	'''     Creates a new instance of the IfcStructuralMember class.
	''' </summary>
	''' <param name="row">Datacube row associated with the newly created instance.</param>
	Protected Sub New(row As Row)
		MyBase.New(row)
	End Sub

	Protected Sub New(dummy As Boolean)
		MyBase.New(dummy)
	End Sub

#End Region

End Class
End Namespace
