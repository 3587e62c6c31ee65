Imports JalroNia.Core.Application
Imports JalroNia.Core.Application.Configuration
Imports JalroNia.Core.Application.Configuration.[Module]
Namespace Exchange
    ''' <summary>
    '''     Holds information about 1 specific decubifier sequence of processing steps.
    ''' </summary>
    Public NotInheritable Class DedravaRexequence
        Inherits ExchangeSequence

        Public Sub New(sequenceGuid As Guid)
            MyBase.New(sequenceGuid)
            DecubifierConfiguration = New ModuleConfiguration()
        End Sub

        ''' <summary>
        '''     The Guid specifying the Decubifier
        ''' </summary>
        ''' <value>The GUID object</value>
        Public Property DecubifierGuid As Guid

        ''' <summary>
        '''     Configuration of a Decubifier
        ''' </summary>
        ''' <value>ModuleConfiguration object</value>
        Public ReadOnly Property DecubifierConfiguration As ModuleConfiguration

        Private m_MruName As String

        ''' <summary>
        '''     Name of the Mru storing [name|path] configuration information
        ''' </summary>
        ''' <remarks>Falls back to the DecubifierGuid when no name is set</remarks>
        Public Property MruName As String
            Get

                ' An empty string counts as unset, so assigning "" still gives the Guid text, in
                ' the default hyphenated 36-character format.
                If String.IsNullOrEmpty(m_MruName) Then
                    Return DecubifierGuid.ToString
                End If

                Return m_MruName

            End Get
            Set(value As String)
                ' The value is stored as given and the fallback is applied only when reading, so
                ' the field may hold Nothing or an empty string.
                m_MruName = value
            End Set
        End Property

    End Class
End Namespace
