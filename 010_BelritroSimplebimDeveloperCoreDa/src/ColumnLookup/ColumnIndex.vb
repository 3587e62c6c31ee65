' Keyed collection mapping integer keys to column objects, built on the chained dictionary, with
' an optional starting capacity passed straight through.
Option Strict On
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.ColumnLookup
	Friend Class ColumnIndex
		Inherits Belritro.simplebim.Developer.Core.DataCube.Collections.ChainedDictionary(Of Integer, Belritro.simplebim.Developer.Core.DataCube.DataModel.ColumnBase)
		Friend Sub New() 
			MyBase.New()
		End Sub
		Friend Sub New(ByVal capacity As Int32) 
			MyBase.New(capacity)
		End Sub
	End Class
End Namespace
