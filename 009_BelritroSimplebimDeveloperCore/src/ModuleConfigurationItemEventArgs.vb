''' <summary>
''' Provides data for an event that exposes an <see cref="Item"/> of a <see cref="ModuleConfigurationFile"/> .</summary>
Public Class ModuleConfigurationItemEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The constructor is Friend, so only code in this assembly can create these arguments.
    ''' </summary>
    Private ReadOnly _item As ModuleConfigurationItem

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ModuleConfigurationItemEventArgs"/> class.</summary>
    ''' <param name="item">The changed <see cref="ModuleConfigurationItem"/> .</param>
    Friend Sub New(ByVal item As ModuleConfigurationItem)
        MyBase.New()

        ' The item is kept without a null check. The same instance is held, so later SetValue
        ' calls show through Item.
        _item = item
    End Sub

    ''' <summary>
    ''' Gets the changed <see cref="ModuleConfigurationItem"/> .</summary>
    Public ReadOnly Property Item As ModuleConfigurationItem
        Get
            Return _item
        End Get
    End Property

End Class
