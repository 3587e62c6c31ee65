' Spreads a fixed progress scale, 100 by default, over a number of operation steps, so each step
' reports only the increment it adds.
Namespace Progress
	Public NotInheritable Class ProgressReporter
		Private ReadOnly _totalSteps As Integer
		Private ReadOnly _progressSteps As Integer

		Private _totalProgress As Double

		Public Sub New(ByVal operationSteps As Integer)
			_totalSteps = operationSteps
			_progressSteps = 100

			Init()
		End Sub

		Public Sub New(ByVal operationSteps As Integer, ByVal progressSteps As Integer)
			_totalSteps = operationSteps
			_progressSteps = progressSteps

			Init()
		End Sub

		Private Sub Init()
			_totalProgress = _progressSteps / _totalSteps
		End Sub

		''' <summary>
		''' Returns the floored cumulative progress at this step minus that at the previous step,
		''' e.g. 3 steps over 100 gives 33.3 per step, so step 2 yields 66 - 33 = 33; the first step
		''' always yields 1 and the last 0.
		''' </summary>
		Public Function GetProgressStep(ByVal operationStep As Integer) As Integer
			Dim prevProgress As Integer

			If (operationStep = 1) Then Return 1
			If (operationStep = _totalSteps) Then Return 0

			Dim currProgress = CInt(Math.Floor(_totalProgress * operationStep))

			prevProgress = CInt(Math.Floor(_totalProgress * (operationStep - 1)))

			Return currProgress - prevProgress
		End Function
	End Class
End Namespace
