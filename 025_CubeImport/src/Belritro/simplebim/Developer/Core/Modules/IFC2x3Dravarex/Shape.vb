Namespace Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
''' <summary>
''' One shape item of a representation map, known by its P21 line number. SimilarMappedItem
''' compares its shapes through Equals_internal; ShapeMappedItem adds the instancing attributes.
''' </summary>
Public Class Shape

    Public Sub New(lineNumber As Int64)
        Me.LineNumber = lineNumber
    End Sub

    Public ReadOnly Property LineNumber As Int64

    ''' <summary>
    ''' A plain shape equals another plain shape of the same line; checkEverything adds nothing
    ''' here.
    ''' </summary>
    Public Overridable Function Equals_internal(obj As Object, checkEverything As Boolean) As Boolean
        Return obj IsNot Nothing AndAlso obj.GetType() Is GetType(Shape) AndAlso DirectCast(obj, Shape).LineNumber = LineNumber
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Return Equals_internal(obj, True)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return LineNumber.GetHashCode()
    End Function

End Class
End Namespace
