' Wraps a row as a point structural connection, or binds a new instance to its table after the
' base dummy constructor runs.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcStructuralPointConnection

	Inherits IfcStructuralConnection


	Sub New(row As DataCube.DataModel.Row)
		MyBase.New(row)
	End Sub


	Sub New(model As DataCube.DataModel.Model)
		MyBase.New(dummy:=True)
		Dim tb As DataCube.DataModel.Table = model.Tables(Constants.STRUCTURALPOINTCONNECTION)
		SetTable(tb, False)
	End Sub


End Class
End Namespace
