' Shows a 3D point as three numeric editors for X, Y and Z, plus a unit combo that holds a single
' entry. Callers fill it with LoadValues or the X, Y, Z and Unit properties. Every coordinate
' write goes through SetValueToNumericEditor. That method sets the shared _internalChange flag
' around each write, so only user edits reach the ValueChanged event.
Imports Infragistics.Win


Public Class control3DPointInput


#Region " MIEMBROS "

    Private _unPreviousValue As String
    Private _unLabelStyle As String

    ''' <summary>
    ''' True only while code writes a coordinate editor. NumericEditor_ValueChanged reads it to drop
    ''' the editor events that such a write fires.
    ''' </summary>
    Private _internalChange As Boolean

#End Region

#Region " LOAD VALUES "

    ''' <summary>
    ''' Sets the null text first, then the unit, then the coordinates. Each coordinate write is
    ''' flagged as internal, so loading raises no ValueChanged.
    ''' </summary>
    Public Sub LoadValues(ByVal x As Double?, _
                          ByVal y As Double?, _
                          ByVal z As Double?, _
                          ByVal unit As String, _
                          ByVal nullText As String)

        NumericEditor_NullText_Changed(nullText)
        Me.Unit = unit
        Me.X = x
        Me.Y = y
        Me.Z = z

    End Sub

    Public Sub UnloadValues()

        ' Empties the three editors and the unit list, and also blanks the null text they show.
        LoadValues(Nothing, Nothing, Nothing, Nothing, Nothing)

    End Sub

#End Region

#Region " EVENTS "

    '=============================================================
    'Define the ValueChangedEventHandler Delegate
    Public Delegate Sub ValueChangedEventHandler(ByVal e As Object, ByVal o As EventArgs)

    'Define the ValueChanged Event
    Public Event ValueChanged As ValueChangedEventHandler

    Private Sub control3DPointInput_EnabledChanged( _
    ByVal e As Object, _
    ByVal o As EventArgs _
    ) Handles Me.EnabledChanged

    End Sub

    Private Sub NumericEditor_ValueChanged( _
    ByVal sender As Object, _
    ByVal e As EventArgs _
    ) Handles uneX.ValueChanged, uneY.ValueChanged, uneZ.ValueChanged

        ' Values set by code (LoadValues, X, Y, Z) are no edits.
        If Not _internalChange Then RaiseEvent ValueChanged(Me, e)

    End Sub

#End Region


#Region " PROPERTIES "

    Public Property X As Double?
        Get
            Return GetValueFromNumericEditor(uneX)
        End Get
        Set(value As Double?)
            SetValueToNumericEditor(uneX, value)
        End Set
    End Property

    Public Property Y As Double?
        Get
            Return GetValueFromNumericEditor(uneY)
        End Get
        Set(value As Double?)
            SetValueToNumericEditor(uneY, value)
        End Set
    End Property

    Public Property Z As Double?
        Get
            Return GetValueFromNumericEditor(uneZ)
        End Get
        Set(value As Double?)
            SetValueToNumericEditor(uneZ, value)
        End Set
    End Property

    Public Property Unit As String
        Get
            Return GetEditorValue()
        End Get
        Set(value As String)
            ' Rebuilds the list so it holds only the given unit, which leaves the combo no other
            ' choice to offer. Nothing leaves the list empty and the value Nothing.
            uceUnit.Items.Clear()
            If value IsNot Nothing Then uceUnit.Items.Add(value)
            uceUnit.Value = value
        End Set
    End Property

#End Region


#Region " SET VALUES "

    Private Sub SetValueToNumericEditor( _
    ByVal control As Infragistics.Win.UltraWinEditors.UltraNumericEditor, _
    ByVal value As Double? _
    )

        ' The flag is set before the assignment and cleared after it, because the editor's
        ' ValueChanged handler runs during the assignment and must see it set.
        _internalChange = True
        control.Value = value
        _internalChange = False

    End Sub

    Private Function GetValueFromNumericEditor( _
    ByVal editor As Infragistics.Win.UltraWinEditors.UltraNumericEditor _
    ) As Double?

        ' This is the default result, so an empty or non-numeric editor gives Nothing rather than
        ' a conversion error. For example, 2.5 comes back as 2.5, and an empty editor as Nothing.
        GetValueFromNumericEditor = Nothing

        If Not editor.Value Is Nothing AndAlso IsNumeric(editor.Value) Then
            Return CDbl(editor.Value)
        End If

    End Function

#End Region

#Region " EDITOR VISIBLE ELEMENTS HANDLING "

    Private Sub ShowHideNumericEditorElements( _
    ByVal e As Object, _
    o As System.EventArgs _
    )


    End Sub

    ''' <summary>
    ''' All three coordinate editors share one null text.
    ''' </summary>
    Private Sub NumericEditor_NullText_Changed( _
    ByVal e As String _
    )

        uneX.NullText = e
        uneY.NullText = e
        uneZ.NullText = e

    End Sub

    Private Function GetEditorValue() As String

        Return CStr(uceUnit.Value)

    End Function

#End Region

End Class
