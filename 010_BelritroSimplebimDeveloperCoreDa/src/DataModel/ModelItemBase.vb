' Base for items owned by a Model. It keeps the parent model and exposes it and its cube, while
' subclasses supply the name, description and source identity.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

Public MustInherit Class ModelItemBase

    Private fModel As Model

    Friend Sub New(parent As Model)
        Me.fModel = parent
    End Sub

    Public MustOverride ReadOnly Property Name As String


    Public MustOverride ReadOnly Property Description As String

    Public ReadOnly Property Model As Model
        Get
            Return fModel
        End Get
    End Property

    Public ReadOnly Property Cube As Cube
        Get
            Return fModel.Cube
        End Get
    End Property

    Public MustOverride ReadOnly Property SourceIdentity As IdentityBase

    ''' <summary>
    ''' Clears the model link, after which Model returns Nothing and Cube can no longer be reached.
    ''' </summary>
    Protected Sub DisposeBase()
        fModel = Nothing
    End Sub

End Class
End Namespace
