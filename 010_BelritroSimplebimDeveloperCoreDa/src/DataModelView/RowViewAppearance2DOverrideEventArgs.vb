Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView
    ''' <summary>
    '''     Provides data for the
    '''     <see cref="Appearance2DOverrideTracker.AppearanceOverrideChanged">RowViewIFCRvAppearanceOverride.appearanceOverrideChanged</see>
    '''     event.
    ''' </summary>
    Public Class RowViewAppearance2DOverrideEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Used when an override is set on the rows.
        ''' </summary>
        Friend Sub New(appearance As Appearance2D, rows As RowViewCollection)
            Me.Appearance = appearance
            Me.Rows = rows
        End Sub

        ''' <summary>
        ''' Leaves Appearance as Nothing, which makes the event read as an override removal.
        ''' </summary>
        Friend Sub New(rows As RowViewCollection)
            Me.Rows = rows
        End Sub

        ''' <summary>
        ''' Removal is judged only by a missing appearance. Passing Nothing to the two-argument
        ''' constructor also reads as a removal.
        ''' </summary>
        Public ReadOnly Property OverrideRemoved As Boolean
            Get
                Return Appearance Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Always the opposite of OverrideRemoved.
        ''' </summary>
        Public ReadOnly Property OverrideSet As Boolean
            Get
                Return Not OverrideRemoved
            End Get
        End Property

        ''' <summary>
        '''     Gets the <see cref="Appearance2D">appearance override</see>.
        ''' </summary>
        Public ReadOnly Property Appearance As Appearance2D

        ''' <summary>
        '''     Gets the rows of which the appearance override was set.
        ''' </summary>
        Public ReadOnly Property Rows As RowViewCollection
    End Class
End Namespace
