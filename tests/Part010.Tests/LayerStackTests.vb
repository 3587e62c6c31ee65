Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Xunit

Public Class LayerStackTests

    ''' <summary>
    ''' Logs its own name and then the model it receives into a list shared by every layer, so one
    ''' list shows both the order in which the stack calls the layers and the model each one got.
    ''' </summary>
    Private Class RecordingLayer
        Implements ILayerModule

        Private ReadOnly _name As String
        Private ReadOnly _log As List(Of Object)

        Public Sub New(name As String, log As List(Of Object))
            _name = name
            _log = log
        End Sub

        Public Sub Process(model As Model) Implements ILayerModule.Process
            _log.Add(_name)
            _log.Add(model)
        End Sub

        Public ReadOnly Property Guid As Guid Implements Belritro.Simplebim.Developer.Core.IModule.Guid
            Get
                Return Guid.Empty
            End Get
        End Property

        Public ReadOnly Property Name As String Implements Belritro.Simplebim.Developer.Core.IModule.Name
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Description As String Implements Belritro.Simplebim.Developer.Core.IModule.Description
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Image As System.Drawing.Bitmap Implements Belritro.Simplebim.Developer.Core.IModule.Image
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements Belritro.Simplebim.Developer.Core.IModule.Enabled
            Get
                Return True
            End Get
        End Property
    End Class

    <Fact>
    Public Sub EveryLayerProcessesTheModelOnceNewestFirst()
        ' The log holds Object so that layer names and the model instance can sit together in one
        ' sequence.
        Dim log As New List(Of Object)
        Dim model As Model = New Cube().Models.Add()
        Dim stack As New LayerStack()
        stack.Add(New RecordingLayer("first", log))
        stack.Add(New RecordingLayer("second", log))

        stack.ApplyToOriginal(model)

        ' The layer added last runs first, and each layer appears exactly once with the same model
        ' instance that was passed to ApplyToOriginal.
        Assert.Equal(New Object() {"second", model, "first", model}, log.ToArray())
    End Sub

End Class
