''' <summary>
''' Provides data about the current configuration item.
''' </summary>
Public Class ModuleConfigurationItemEventArgs
    Inherits EventArgs

    Private ReadOnly m_Item As ModuleConfigurationItem

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ModuleConfigurationItemEventArgs"/> class.
    ''' </summary>
    ''' <param name="item">The item.</param>
    Friend Sub New(item As ModuleConfigurationItem)
        ' Only this assembly can create these. The item is a reference type, so later setvalue
        ' calls on it are seen through Item.
        m_Item = item
    End Sub

    ''' <summary>
    ''' Gets the item.
    ''' </summary>
    Public ReadOnly Property Item As ModuleConfigurationItem
        Get
            Return m_Item
        End Get
    End Property
End Class
