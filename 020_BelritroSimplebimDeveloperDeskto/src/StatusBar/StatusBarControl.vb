Namespace StatusBar
    '''<summary>
    ''' Represents a Windows control to be placed on the status bar.
    '''</summary>
    Public NotInheritable Class StatusBarControl
        Inherits StatusBarToolBase

        ''' <summary>
        ''' The property below hands out this same instance and offers no way to replace it.
        ''' </summary>
        Private _control As Control

        Public Sub New(control As Control, width As Integer, widthIsAdjustable As Boolean)
            MyBase.New(width, widthIsAdjustable)
            _control = control
        End Sub

        '''<summary>
        ''' The control hosted by the status bar.
        '''</summary>
        Public ReadOnly Property Control As Control
            Get
                Return _control
            End Get
        End Property

    End Class
End Namespace
