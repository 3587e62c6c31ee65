Namespace Settings

    ''' <summary>
    ''' Specialized SettingsNode as root application node of a complete settings tree
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ApplicationSettings
        Inherits SettingsNode

#Region "CONSTRUCTOR"

        '''<summary>
        ''' Constructor.
        '''</summary>
        Public Sub New()
            MyBase.New(ApplicationSettings.ApplicationNodeKey, Nothing)
        End Sub

#End Region

#Region "PROPERTIES"

        ''' <summary>
        ''' Returns whether or not the current instance is the highest node in the parent tree
        ''' </summary>
        ''' <returns>
        ''' This specialization always returns True as this implementation is always root.
        ''' </returns>
        Public Overrides ReadOnly Property IsRoot() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The separator used to seperate individual (child) node keys from each other in a complete node key.
        ''' </summary>
        Public Const NodeKeySeparator As String = "\"

        ''' <summary>
        ''' The key defined for the root application node.
        ''' </summary>
        Public Const ApplicationNodeKey As String = "APPLICATION"

#End Region

#Region "INTERNAL METHODS"

        ''' <summary>
        ''' Sets the key of the application node.
        ''' </summary>
        ''' <param name="key">The new key.</param>
        Friend Sub SetApplicationKey(key As String)
            SetKeyInternal(key)
        End Sub

        ''' <summary>
        ''' Clears the content and sets the key of the application node.
        ''' </summary>
        Friend Overloads Sub Clear(key As String)
            Clear()
            SetApplicationKey(key)
        End Sub

#End Region

    End Class

End Namespace
