Imports System
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Utils
Imports Belritro.Simplebim.Developer.Core.DataCube.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
	Public MustInherit Class IfcEdgeFeature
		Inherits IfcFeatureElementSubtraction
		#Region "Attributes"
		#End Region

		#Region "Constructors"
		Protected Sub New(row As Row)
			MyBase.New(row)
		End Sub

		Protected Sub New(dummy as Boolean)
			MyBase.New(dummy)
		End Sub
		#End Region
	End Class 
End Namespace
