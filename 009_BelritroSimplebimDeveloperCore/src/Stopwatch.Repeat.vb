''' <summary>
''' Stopwatch whose ToString formats Elapsed through Application.TimespanToString.
''' </summary>
Public NotInheritable Class Stopwatch
	Inherits System.Diagnostics.Stopwatch

	Public Sub New()
	End Sub

	Public Overrides Function ToString() As String
		Return Application.TimespanToString(MyBase.Elapsed)
	End Function
End Class
