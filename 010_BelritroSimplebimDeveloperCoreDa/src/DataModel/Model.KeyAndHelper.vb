Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable, IWithAppearance3D, IComparable(Of Model)

#Region "Fields"

    '### REPEATED FIELDS ###

    ' Indicates the layer
    ' Model helper instance
    Private _modelHelper As DataModel.Helpers.ModelHelper

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the key of the model
    ''' </summary>
    ''' <value>The key expression.</value>
    Public ReadOnly Property Key As ModelKey
        Get
            Call Me.ThrowIfDisposed()
            Return New ModelKey(_keyValue)
        End Get
    End Property

    ''' <summary>
    ''' Gets the model helper.
    ''' </summary>
    Public ReadOnly Property Helper As ModelHelper
        Get
            Call Me.ThrowIfDisposed()
            Return _modelHelper
        End Get
    End Property

#End Region


End Class
End Namespace
