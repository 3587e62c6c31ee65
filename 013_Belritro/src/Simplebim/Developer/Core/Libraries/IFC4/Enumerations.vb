' Translates between the two member names of the segment index select and the numbers 1 and 2, in
' both directions, through shared functions on classes whose private constructors block
' instantiation.
Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class EntityNames

        Private Sub New()
        End Sub

    End Class

    Public Class Enumerations

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Matching ignores case, so "ifcarcindex" yields 1; a Nothing name throws because Equals
        ''' is called on it.
        ''' </summary>
        Public Shared Function TryGetIfcSegmentIndexSelectIndex(name As String, ByRef index As Integer) As Boolean
            If name.Equals("IfcArcIndex", StringComparison.OrdinalIgnoreCase) Then
                index = 1
                Return True
            ElseIf name.Equals("IfcLineIndex", StringComparison.OrdinalIgnoreCase) Then
                index = 2
                Return True
            Else
                ' On no match, index keeps whatever value the caller passed.
                Return False
            End If
        End Function

        ''' <summary>
        ''' Inverse of the name lookup, always returning the canonical casing; any index other than
        ''' 1 or 2 leaves name untouched.
        ''' </summary>
        Public Shared Function TryGetIfcSegmentIndexSelectName(index As Integer, ByRef name As String) As Boolean
            Select Case index
                Case 1
                    name = "IfcArcIndex"
                    Return True
                Case 2
                    name = "IfcLineIndex"
                    Return True
                Case Else
                    Return False
            End Select
        End Function
    End Class
End Namespace
