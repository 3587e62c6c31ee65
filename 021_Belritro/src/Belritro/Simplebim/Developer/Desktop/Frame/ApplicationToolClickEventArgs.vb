Namespace Belritro.Simplebim.Developer.Desktop.Frame
    ''' <summary>
    ''' Represents the event arguments for the <see cref="IApplicationFrame.ApplicationToolClick" /> event.
    ''' </summary>
    Public Class ApplicationToolClickEventArgs
        Inherits EventArgs

#Region "Constuctor"

        ''' <summary>
        ''' Only code in this assembly can create these arguments. The values are fixed here and
        ''' exposed through read-only properties. No argument is checked, so Nothing is stored as
        ''' given.
        ''' </summary>
        Friend Sub New(ByVal clickedToolKey As String, ByVal displayText As String, ByVal dataValue As Object)
            ' The key of the clicked tool. The display text and data value belong to the selected
            ' list item.
            Me.ToolKey = clickedToolKey
            Me.ListItemDisplayText = displayText
            Me.ListItemDataValue = dataValue
        End Sub

#End Region

        ''' <summary>
        ''' The key of the <see cref="T:Infragistics.Win.UltraWinToolbars.ButtonToolBase" /> instance representing the clicked button.
        ''' </summary>
        ''' <value>The key of the <see cref="T:Infragistics.Win.UltraWinToolbars.ButtonToolBase" /> instance.</value>
        ''' <returns>The key of the <see cref="T:Infragistics.Win.UltraWinToolbars.ButtonToolBase" /> instance.</returns>
        ''' <remarks>This property is equivalent to the <see cref="T:Infragistics.Win.UltraWinToolbars.ButtonToolBase" />.<see
        '''         cref="P:Infragistics.Win.UltraWinToolbars.ToolBase.Key" /> property of the <see cref="T:Infragistics.Win.UltraWinToolbars.ButtonToolBase" />
        ''' instance clicked resulting in this event raising.</remarks>
        Public ReadOnly Property ToolKey As String

        ''' <summary>
        ''' Represents the text associated with selected <see cref="T:Infragistics.Win.UltraWinToolbars.ListToolItem" />.
        ''' </summary>
        ''' <value>The string representing the text of the ListToolItem.</value>
        ''' <returns>The string representing the text of the ListToolItem.</returns>
        ''' <remarks>This property is equivalent to the ListToolItem.DisplayText property.</remarks>
        Public ReadOnly Property ListItemDisplayText As String

        ''' <summary>
        ''' Represents the data value of selected <see cref="T:Infragistics.Win.UltraWinToolbars.ListToolItem" />.
        ''' </summary>
        ''' <value>The object representing the data value of selected <see cref="T:Infragistics.Win.UltraWinToolbars.ListToolItem" />.</value>
        ''' <returns>The object representing the data value of selected <see cref="T:Infragistics.Win.UltraWinToolbars.ListToolItem" />.</returns>
        ''' <remarks>This property is equivalent to the ListToolItem.DataValue property.</remarks>
        Public ReadOnly Property ListItemDataValue As Object

    End Class
End Namespace
