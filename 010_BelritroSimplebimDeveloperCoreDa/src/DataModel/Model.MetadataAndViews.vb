Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace DataModel

    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements ReferenceGeometry.IWithAppearance3D

        Implements IComparable(Of Model)

#Region "Model Identification"



#End Region


#Region "Model Metadata and Statistics"

        ''' <summary>
        ''' The property is ReadOnly with no setter, so callers can use the collection it returns
        ''' but cannot swap in another one.
        ''' </summary>
        Public ReadOnly Property Metadata() As MetadataCollection
            Get
                ' Like every public member here, this throws once the model is disposed.
                Me.ThrowIfDisposed()
                Return _Metadata
            End Get
        End Property

        Public ReadOnly Property ModelViews() As ModelViewCollection
            Get
                ' The disposal check comes before _ModelViews is read, so a disposed model throws
                ' instead of handing out its views.
                Me.ThrowIfDisposed()
                Return _ModelViews
            End Get
        End Property

#End Region



    End Class

End Namespace
