Namespace DataModelView
''' <summary>
''' Holds enumerable set of events, which can fired when the underlying model is changed.
''' </summary>
Public Class ModelViewChangeEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Constructor, cannot be instantiated outside of the assembly.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        _modelViewChangeEvents = New List(Of EventArgs)
    End Sub
    ''' <summary>
    ''' Events are kept in the order added, and duplicates are not removed.
    ''' </summary>
    Friend Sub Add(arg As EventArgs)
        _modelViewChangeEvents.Add(arg)
        If TypeOf arg Is RowViewAppearance3DOverrideEventArgs Then
            ' The flag is set once and never cleared, so it stays True after the first matching
            ' event.
            _hasRowViewAppearanceEvents = True
        End If
    End Sub

    Dim _modelViewChangeEvents As List(Of EventArgs)

    ''' <summary>
    ''' Gets the events, which have been fired.
    ''' </summary>
    Public ReadOnly Property ModelViewChangeEvents As System.Collections.ObjectModel.ReadOnlyCollection(Of EventArgs)
        Get
            ' The wrapper is not a copy, so events added later show through it.
            Return _modelViewChangeEvents.AsReadOnly
        End Get
    End Property
    Dim _hasRowViewAppearanceEvents As Boolean

    ''' <summary>
    ''' Gets the value indicating whether the events contain at least one RowViewAppearanceChangeEvent.
    ''' </summary>
    Public ReadOnly Property HasRowViewAppearanceEvents As Boolean
        Get
            Return _hasRowViewAppearanceEvents
        End Get
    End Property
End Class
End Namespace
