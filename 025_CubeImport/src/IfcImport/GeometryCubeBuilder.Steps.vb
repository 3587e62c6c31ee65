Namespace IfcImport
Partial Friend Class GeometryCubeBuilder

    ''' <summary>
    ''' The task steps of the reading section (FillRowFromIfcEntities starts it with 30).
    ''' </summary>
    Private Const ReadingSectionSteps As Integer = 30

    ''' <summary>
    ''' The placement offset given to ImportModel has three entries (X, Y, Z); none given reads
    ''' as (0, 0, 0).
    ''' </summary>
    Private Sub InitializePlacementMatrix()
        If _placementMatrix Is Nothing OrElse _placementMatrix.Length < 3 Then
            _placementMatrix = New Double(2) {}
        End If
    End Sub

    ''' <summary>
    ''' The origin of the model's first axis placement (ClassificationWriter.ComputeAxisPlacement).
    ''' False, and the offsets untouched, when that origin is (0, 0, 0).
    ''' </summary>
    Private Function TryGetOriginOffset(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Boolean
        Dim values As Double() = CubeImport.ClassificationWriter.ComputeAxisPlacement(_modelHandle).Get()
        If values(12) = 0.0 AndAlso values(13) = 0.0 AndAlso values(14) = 0.0 Then
            Return False
        End If
        x = values(12)
        y = values(13)
        z = values(14)
        Return True
    End Function

    ''' <summary>
    ''' Counts one instance of the reading loop. Every interval instances it reports the text with
    ''' the count, and advances the section's task steps in proportion to total.
    ''' </summary>
    Private Sub ReportProgress(text As String, total As Integer, ByRef count As Integer, interval As Integer, ByRef stepsDone As Integer)
        count += 1
        If interval <= 0 OrElse count Mod interval <> 0 Then
            Return
        End If
        RaiseEvent ProgressInfoChanged(String.Format("{0} {1}/{2}", text, count, total))
        Dim reached As Integer = CInt(System.Math.Min(ReadingSectionSteps, CLng(count) * ReadingSectionSteps \ System.Math.Max(total, 1)))
        If reached > stepsDone Then
            stepsDone = reached
            RaiseEvent TaskStepsCompleted(stepsDone)
        End If
    End Sub

    ''' <summary>
    ''' Ends an import: drops the per-import lookups (tables by entity, columns by attribute, skip
    ''' and flag maps), which hold the model's tables and columns.
    ''' </summary>
    Private Sub FinishImport()
        _tablesByEntityId = Nothing
        _attributeIdByColumn = Nothing
        _entitySkipMap = Nothing
        _inverseSkipMap = Nothing
        _buildingStoreyFlags = Nothing
        _entityFlags = Nothing
    End Sub

End Class
End Namespace
