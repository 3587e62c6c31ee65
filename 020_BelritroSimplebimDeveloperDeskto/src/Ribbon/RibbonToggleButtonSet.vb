' Groups ribbon toggle buttons by key and decides, when one is clicked, which buttons in the group
' end up on. Buttons are registered with AddButton. HandleRibbonToolClick then applies the set's
' rules: the all-down key, Ctrl multi-select, and keeping at least one button on. While it is
' setting IsOn, the _changingAllButtons flag makes any call that arrives in the meantime be
' ignored.
Imports System.Windows.Forms

Namespace Ribbon
    Public Class RibbonToggleButtonSet
        Private ToggleButtons As Dictionary(Of String, RibbonToggleButton)
        ''' <summary>
        ''' Set True only around the IsOn assignments in HandleRibbonToolClick; while True, further
        ''' calls to that method return False without changing anything.
        ''' </summary>
        Private _changingAllButtons As Boolean = False
        Private _allowAllUp As Boolean
        Private _allowMultiSelect As Boolean
        Private _allDownKey As String

        Public Sub New(ByVal allowAllUp As Boolean, ByVal allowMultiSelect As Boolean)
            ' Passes an empty all-down key; the all-down branch runs only when the clicked key
            ' equals this value and is also a registered button key.
            Call Me.New(allowAllUp, allowMultiSelect, "")
        End Sub

        Public Sub New(ByVal allowAllUp As Boolean, ByVal allowMultiSelect As Boolean, ByVal allDownKey As String)
            ToggleButtons = New Dictionary(Of String, RibbonToggleButton)
            _allowAllUp = allowAllUp
            _allowMultiSelect = allowMultiSelect
            _allDownKey = allDownKey
        End Sub

        Public ReadOnly Property ChangingAllButtons() As Boolean
            Get
                Return _changingAllButtons
            End Get
        End Property

        ''' <summary>
        ''' The button's Key becomes the dictionary key; a later button with an already registered
        ''' key is ignored and the first one stays.
        ''' </summary>
        Public Sub AddButton(ByRef button As RibbonToggleButton)
            If Not ToggleButtons.ContainsKey(button.Key) Then
                ToggleButtons.Add(button.Key, button)
            End If
        End Sub

        ''' <summary>
        ''' Returns True after the all-down case, after a Ctrl click that is left alone, and after a
        ''' single-select switch; returns False when the call is ignored, the key is unknown, or the
        ''' clicked button is forced on.
        ''' </summary>
        Public Function HandleRibbonToolClick(ByVal key As String) As Boolean
            If ChangingAllButtons Then
                Return False
            ElseIf Not ToggleButtons.ContainsKey(key) Then
                Return False
            ElseIf key = _allDownKey Then
                _changingAllButtons = True
                For Each k As String In ToggleButtons.Keys
                    ToggleButtons(k).IsOn = True
                Next
                _changingAllButtons = False
                Return True
            ElseIf (Control.ModifierKeys = Keys.Control And _allowMultiSelect) OrElse (Control.ModifierKeys = Keys.ControlKey And _allowMultiSelect) Then
                If _allowAllUp OrElse isAnyButtonOn(key) Then
                    Return True
                End If
                _changingAllButtons = True
                ToggleButtons(key).IsOn = True
                _changingAllButtons = False
                Return False
            ElseIf Not isAnyButtonOn(key) Then
                _changingAllButtons = True
                ToggleButtons(key).IsOn = True
                _changingAllButtons = False
                Return False
            Else
                ' Single-select: with A on and B clicked, B is set on and A, like every other
                ' button, is set off.
                _changingAllButtons = True
                For Each k As String In ToggleButtons.Keys
                    If k = key Then
                        ToggleButtons(k).IsOn = True
                    Else
                        ToggleButtons(k).IsOn = False
                    End If
                Next
                _changingAllButtons = False
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns True as soon as any button is on, and also when no button carries the given key;
        ''' it returns False only when the key's button is found and every button is off, e.g. A and
        ''' B both off with key A.
        ''' </summary>
        Private Function isAnyButtonOn(ByVal key As String) As Boolean
            Dim _keyFound As Boolean = False
            For Each rb As RibbonToggleButton In ToggleButtons.Values
                If rb.IsOn Then
                    Return True
                ElseIf rb.Key = key Then
                    _keyFound = True
                End If
            Next
            If Not _keyFound Then
                Return True
            End If
            Return False
        End Function

    End Class
End Namespace
