Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    Public NotInheritable Class CubeModelCollection
        Implements IEnumerable(Of Model)

        ''' <summary>
        ''' Reads a count from the section, then builds that many models one after another from the
        ''' same reader and adds each to this collection; the two reference flags, the layer and the
        ''' property name are passed unchanged to every model.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Friend Sub LoadModels(ByVal reader1 As StreamSectionReader, ByVal validateReferencesInStream As Boolean, ByVal dropInvalidReferencesInStream As Boolean, ByVal cubeModelLayer As ICubeModelLayer, ByVal virtualPropertyName As String)
            Dim i As Integer

            Dim modelsCount As Integer = reader1.j9Kt91ElU9()

            ' A count of zero or less skips the loop, so no model is added.
            For i = 1 To modelsCount
                Dim model As New Model(_cube, reader1, True, validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer, virtualPropertyName)

                ' Models are added in the order they are built from the stream.
                AddInner(model)

            Next
        End Sub

End Class

End Namespace
