' Pairs a model view module with the data model it was created for, and exposes the module's view,
' its identifiers and, when the module implements the ribbon tab interface, that interface. The
' view is read from the module on first use and then cached. The GUID properties go through that
' cached view, so they keep reporting the first view the module returned.
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Global.ModelViewModules


Friend Class ModelViewModuleInfo
    Private m_module As Belritro.Simplebim.Developer.Core.Runtime.IModelViewModule
    Private m_model As Model
    Private m_modelView As ModelView
    Private m_state As Object

    Friend Sub New(modelViewModule As Belritro.Simplebim.Developer.Core.Runtime.IModelViewModule, dataModel As Model)
        m_module = modelViewModule
        m_model = dataModel
    End Sub

    Friend ReadOnly Property ModelViewModule As Belritro.Simplebim.Developer.Core.Runtime.IModelViewModule
        Get
            Return m_module
        End Get
    End Property

    Friend ReadOnly Property ModelView As ModelView
        Get
            ' The module is asked only while the field is Nothing, so a Nothing result is not
            ' cached and the module is asked again on the next read.
            If m_modelView Is Nothing Then
                m_modelView = m_module.ModelView
            End If
            Return m_modelView
        End Get
    End Property

    Friend ReadOnly Property TypeGuid As System.Guid
        Get
            ' Reading this goes through the ModelView property, so it starts the first fetch from
            ' the module if none has happened yet.
            Return ModelView.TypeGuid
        End Get
    End Property

    Friend ReadOnly Property InstanceGuid As System.Guid
        Get
            Return ModelView.InstanceGuid
        End Get
    End Property

    Friend ReadOnly Property Model As Model
        Get
            Return m_model
        End Get
    End Property

    Friend ReadOnly Property HasRibbonTab As Boolean
        Get
            Return TypeOf m_module Is IWithRibbonTab
        End Get
    End Property

    Friend ReadOnly Property RibbonTab As IWithRibbonTab
        Get
            ' Gives Nothing instead of failing the cast when the module lacks the interface, so
            ' callers can test the result or check HasRibbonTab first.
            If HasRibbonTab Then
                Return DirectCast(m_module, IWithRibbonTab)
            Else
                Return Nothing
            End If
        End Get
    End Property
End Class


End Namespace
