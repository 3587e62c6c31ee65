Namespace StatusBar
    ''' <summary>
    ''' Width and its adjustability are fixed at construction and cannot be changed afterwards.
    ''' </summary>
    Public MustInherit Class StatusBarToolBase
        ''' <summary>
        ''' Initializes a new instance of the <see cref="StatusBarToolBase"/> class.
        ''' </summary>
        ''' <param name="width">Received width.</param>
        ''' <param name="widthIsAdjustable">if set to <c>true</c> width can be adjusted.</param>
        Public Sub New(width As Integer, widthIsAdjustable As Boolean)
            ' No range check is made, so a zero or negative width is stored as given.
            _width = width
            _widthIsAdjustable = widthIsAdjustable
        End Sub


        Private _width As Integer
        Private _widthIsAdjustable As Boolean
        ''' <summary>
        ''' Gets the width.
        ''' </summary>
        Public ReadOnly Property Width() As Integer
            Get
                Return _width
            End Get
        End Property

        ''' <summary>
        ''' Gets the boolean value which determines if the width is adjustable.
        ''' </summary>
        Public ReadOnly Property WidthIsAdjustable() As Boolean
            Get
                Return _widthIsAdjustable
            End Get
        End Property

    End Class
End Namespace
