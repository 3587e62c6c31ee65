Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

''' <summary>
''' Provides data for <see cref="GroupValidationResult.GroupValidationResultChanged">GroupValidationResultChanged</see> event
''' </summary>
Public Class GroupValidationResultChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The group that was changed
    ''' </summary>
    Private _group As RowViewGroup

    Friend Sub New(group As RowViewGroup)
        _group = group
    End Sub


    ''' <summary>
    ''' Gets the group for which has been changed
    ''' </summary>
    Public ReadOnly Property Group As RowViewGroup
        Get
            ' Returns the stored group reference as it is, without copying it.
            Return Me._group
        End Get
    End Property


End Class
