Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Items
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Utility
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper

#Region "Public Methods"





#End Region

#Region "Extension methods"

#End Region

#Region "Private methods"
		''' <summary>
		''' p1 is passed where the other creators in this class pass their model handle, so the
		''' class and all three properties come from that model. The method returns the handle of
		''' the new instance.
		''' </summary>
		Private Shared Function InvokeEvaluateBoolOp(ByVal p1 As Long, ByVal p2 As Long, ByVal pRes As Long, ByVal op As BooleanOperationType) As Long
			Dim superClass As Long
			Dim parents1() As Long
			Dim res As Long
			Dim mp1 As Long
			Dim mOp As Long
			Dim mp2 As Long
			Dim parents2() As Long

			' The class and properties are looked up through p1. p2 and pRes become the two
			' object-valued properties of the new instance, and op is stored as its Long value.
			superClass = GeometryKernel.GetClassByName(p1, HiddenStrings.TextsAndFlags.GetString(42808))
			mp1 = GeometryKernel.GetPropertyByName(p1, HiddenStrings.TextsAndFlags.GetString(42848))
			mp2 = GeometryKernel.GetPropertyByName(p1, HiddenStrings.TextsAndFlags.GetString(42874))
			mOp = GeometryKernel.GetPropertyByName(p1, HiddenStrings.TextsAndFlags.GetString(42902))
			' The empty string creates the instance without a name, as the other creators in this
			' class do.
			res = GeometryKernel.CreateInstance(superClass, String.Empty)
			' Each parents array holds exactly one handle, matching the count of 1 passed with it
			' to SetObjectTypeProperty below.
			parents1 = New Long(0) {}
			parents1(0) = p2
			parents2 = New Long(0) {}
			parents2(0) = pRes
			GeometryKernel.SetObjectTypeProperty(res, mp1, parents1, 1)
			GeometryKernel.SetObjectTypeProperty(res, mp2, parents2, 1)
			' op is widened to Long and boxed as Object, and the count 1 stores it as a single
			' value.
			GeometryKernel.SetDataTypeProperty(res, mOp, CType(CLng(op), Object), 1)
			Return res
		End Function


#End Region
	End Class
End Namespace
