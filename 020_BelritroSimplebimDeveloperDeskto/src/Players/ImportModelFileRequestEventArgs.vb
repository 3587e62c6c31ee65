' Carries the inputs of a request to import a model file into a model view, in one of two shapes.
' The short shape holds only the target model view guid. The long shape also holds a file name, a
' DravaRexequenceGuid and a cubifier configuration. Values are fixed at construction and
' read-only. Each value has an IsDefined property that a handler checks before using it, because
' the short shape leaves the other three values unset.
Namespace Players
    Public NotInheritable Class ImportModelFileRequestEventArgs
        Inherits EventArgs

        Private m_FileName As String
        Private m_DravaRexequenceGuid As Guid
        Private m_ModelViewGuid As Guid
        Private m_CubifierConfiguration As Core.ModuleConfiguration

        ''' <summary>
        ''' In the short form FileName and CubifierConfiguration stay Nothing and
        ''' DravaRexequenceGuid stays Guid.Empty, so those three IsDefined properties all report
        ''' False.
        ''' </summary>
        Public Sub New(ByVal modelViewGuid As Guid)
            MyBase.New()
            m_ModelViewGuid = modelViewGuid
        End Sub

        Public Sub New(ByVal fileName As String, ByVal dravaRexequenceGuid As Guid, ByVal modelViewGuid As Guid, ByVal cubifierConfiguration As Core.ModuleConfiguration)
            MyBase.New()
            m_FileName = fileName
            m_DravaRexequenceGuid = dravaRexequenceGuid
            m_ModelViewGuid = modelViewGuid
            m_CubifierConfiguration = cubifierConfiguration
        End Sub

        Public ReadOnly Property FileName() As String
            Get
                Return m_FileName
            End Get
        End Property

        Public ReadOnly Property DravaRexequenceGuid() As Guid
            Get
                Return m_DravaRexequenceGuid
            End Get
        End Property

        Public ReadOnly Property CubifierConfiguration() As Core.ModuleConfiguration
            Get
                Return m_CubifierConfiguration
            End Get
        End Property

        Public ReadOnly Property ModelViewGuid() As Guid
            Get
                Return m_ModelViewGuid
            End Get
        End Property

        Public ReadOnly Property FileNameIsDefined() As Boolean
            Get
                Return Not String.IsNullOrEmpty(m_FileName)
            End Get
        End Property

        Public ReadOnly Property DravaRexequenceGuidIsDefined() As Boolean
            Get
                Return Not m_DravaRexequenceGuid.Equals(Guid.Empty)
            End Get
        End Property

        Public ReadOnly Property CubifierConfigurationIsDefined() As Boolean
            Get
                Return Not m_CubifierConfiguration Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Reports False for Guid.Empty, which either constructor stores when the caller passes it.
        ''' </summary>
        Public ReadOnly Property ModelViewGuidIsDefined() As Boolean
            Get
                Return Not m_ModelViewGuid.Equals(Guid.Empty)
            End Get
        End Property
    End Class
End Namespace
