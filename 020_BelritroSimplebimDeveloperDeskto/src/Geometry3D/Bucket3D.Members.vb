Namespace Geometry3D

    ' Members the 3D palette calls on a bucket that no piece held, written from those calls.
    Partial Public Class Bucket3D

        ''' <summary>
        ''' Whether this bucket shows the drag-and-drop title (set for the first bucket only).
        ''' </summary>
        Public Property ShowDragAndDropTitle As Boolean

    End Class

End Namespace
