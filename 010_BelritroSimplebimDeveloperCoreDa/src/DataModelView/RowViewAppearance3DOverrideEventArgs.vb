' Event data for setting or clearing a 3D appearance override on a set of row views. The override
' is cleared when the appearance is Nothing, so the rows-only constructor signals removal.
Namespace DataModelView
Public Class RowViewAppearance3DOverrideEventArgs
    Inherits EventArgs

    Friend Sub New(ByVal appearance As ReferenceGeometry.Appearance3D, ByVal rows As RowViewCollection)
        Me.Appearance = appearance
        Me.Rows = rows
    End Sub

    Friend Sub New(ByVal rows As RowViewCollection)
        Me.Appearance = Nothing
        Me.Rows = rows
    End Sub

    ''' <summary>
    ''' Passing Nothing as the appearance to the two-argument constructor also reads as a removal,
    ''' and OverrideSet is always its opposite.
    ''' </summary>
    Public ReadOnly Property OverrideRemoved As Boolean
        Get
            Return Me.Appearance Is Nothing
        End Get
    End Property

    Public ReadOnly Property OverrideSet As Boolean
        Get
            Return Not Me.OverrideRemoved
        End Get
    End Property

    Public ReadOnly Property Appearance As ReferenceGeometry.Appearance3D

    Public ReadOnly Property Rows As RowViewCollection

End Class
End Namespace
