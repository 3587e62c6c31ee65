Namespace Progress
    ''' <summary>
    ''' ProgressReporter calculates the improvement step for a progress task. As parameter it takes total number of operation steps and optionally total number of
    ''' progress steps. The typical use is as follows:
    ''' <para/>
    ''' Dim reporter as ProgressReporter = new ProgressReporter(100)
    ''' <para/>
    ''' For i As Integer = 0 To 100 Step reporter.GetProgressStep(i)
    ''' <para/>
    ''' ' run an operation here
    ''' <para/>
    ''' Next
    ''' </summary>
    Public NotInheritable Class ProgressReporter
        ''' <summary>
        ''' Number of operation steps that maps to the full progress range; reaching it ends the
        ''' count.
        ''' </summary>
        Private ReadOnly _operationSteps As Integer
        Private ReadOnly _progressSteps As Integer
        ''' <summary>
        ''' Progress units per operation step, e.g. 100 / 200 = 0.5.
        ''' </summary>
        Private _improvement As Double
        ''' <summary>
        ''' Progress units already reported since the last step 1 or final step.
        ''' </summary>
        Private _previousStep As Integer

        ''' <summary>
        ''' Constructs a new ProgressReporter that will report progress in percents.
        ''' </summary>
        ''' <param name="operationSteps">Total amount of operation steps</param>
        Public Sub New(operationSteps As Integer)
            _operationSteps = operationSteps
            _progressSteps = 100

            CalculateImprovement()
        End Sub

        ''' <summary>
        ''' Constructs a new ProgressReporter that will report progress in specific total number of progress steps.
        ''' </summary>
        ''' <param name="operationSteps">Total amount of operation steps</param>
        ''' <param name="progressSteps">Progress division. The typical reminder is 100 for percents.</param>
        Public Sub New(operationSteps As Integer, progressSteps As Integer)
            _operationSteps = operationSteps
            _progressSteps = progressSteps

            CalculateImprovement()
        End Sub

        ''' <summary>
        ''' Calculates a single progress step
        ''' </summary>
        Private Sub CalculateImprovement()
            ' Integer operands with "/" give a Double, so 100 / 40 = 2.5 is not truncated.
            _improvement = _progressSteps / _operationSteps
        End Sub

        ''' <summary>
        ''' Calculates next improvement for a progress reporter
        ''' </summary>
        ''' <param name="operationStep">Current operation step</param>
        ''' <returns>Number of improvements in a progress</returns>
        Public Function GetProgressStep(operationStep As Integer) As Integer
            ' Step 1 restarts the count and always reports one unit, even when the ratio would
            ' give more.
            If operationStep = 1 Then
                _previousStep = 1
                Return 1
            ElseIf operationStep >= _operationSteps Then
                ' Resetting to zero lets the same instance be reused for a new run.
                _previousStep = 0

                Return 0
            Else
                ' Example with 200 steps: step 3 gives Floor(1.5) = 1 and step 4 gives 2.
                Dim currentStep As Integer = CInt(Math.Floor(_improvement * operationStep))

                ' Rounding can leave several operation steps on the same unit; those report 0 so
                ' progress is never counted twice.
                If currentStep > _previousStep Then
                    Dim improvement As Integer = currentStep - _previousStep
                    _previousStep = currentStep

                    Return improvement
                Else
                    Return 0
                End If
            End If
        End Function
    End Class
End Namespace
