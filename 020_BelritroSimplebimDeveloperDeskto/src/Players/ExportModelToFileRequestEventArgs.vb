' Carries the inputs of a request to export a model view to a file: the model view, a target file
' name and a DedravaRexequenceGuid. All three are fixed at construction and exposed read-only. The
' two IsDefined properties let a handler tell whether the optional file name and guid were
' supplied before it relies on them.
Namespace Players
    Public NotInheritable Class ExportModelToFileRequestEventArgs
        Inherits EventArgs

        Private m_DataCubeModelView As Core.DataCube.DataModelView.ModelView
        Private m_FileName As String
        Private m_DedravaRexequenceGuid As Guid

        ''' <summary>
        ''' The constructor is Friend, so only code in this assembly can raise the request. Passing
        ''' Nothing or an empty string for fileName, or Guid.Empty for the guid, marks that value as
        ''' not given.
        ''' </summary>
        Friend Sub New(ByVal modelView As Core.DataCube.DataModelView.ModelView, ByVal fileName As String, ByVal dedravaRexequenceGuid As Guid)
            MyBase.New()
            m_DataCubeModelView = modelView
            m_FileName = fileName
            m_DedravaRexequenceGuid = dedravaRexequenceGuid
        End Sub


        Public ReadOnly Property ModelView() As Core.DataCube.DataModelView.ModelView
            Get
                Return m_DataCubeModelView
            End Get
        End Property

        Public ReadOnly Property FileName() As String
            Get
                Return m_FileName
            End Get
        End Property

        Public ReadOnly Property DedravaRexequenceGuid() As Guid
            Get
                Return m_DedravaRexequenceGuid
            End Get
        End Property

        Public ReadOnly Property FileNameIsDefined() As Boolean
            Get
                Return Not String.IsNullOrEmpty(m_FileName)
            End Get
        End Property

        Public ReadOnly Property DedravaRexequenceGuidIsDefined() As Boolean
            Get
                Return Not m_DedravaRexequenceGuid.Equals(Guid.Empty)
            End Get
        End Property

    End Class
End Namespace
