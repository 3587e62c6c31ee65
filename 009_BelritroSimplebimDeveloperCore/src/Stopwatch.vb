''' <summary>
''' Derived from System.Stoppwatch, adds a method to return result as string.
''' </summary>
Public NotInheritable Class Stopwatch
    Inherits System.Diagnostics.Stopwatch
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Gets the result in a user friendly format.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Application.TimespanToString</remarks>
    Public Overrides Function ToString() As String
        ' Can be called while the watch runs, since Elapsed then gives the time so far.
        Return Application.TimespanToString(Me.Elapsed)
    End Function
End Class
