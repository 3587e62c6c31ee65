' Holds layer modules and runs each one's Process over a given data model, with the most recently
' added layer running first.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Layers
    Public NotInheritable Class LayerStack

        Private _stack As SortedDictionary(Of Integer, ILayerModule)

        Private _counter As Integer

        Public Sub New()
            _stack = New SortedDictionary(Of Integer, ILayerModule)
        End Sub

        Public Sub ApplyToOriginal(originalDataModel As Model)
            For Each entry As KeyValuePair(Of Integer, ILayerModule) In _stack
                entry.Value.Process(originalDataModel)
            Next

        End Sub

        Public Sub Add(layer As ILayerModule)
            ' Keys count down from -1, so the SortedDictionary's ascending order visits newer
            ' layers first: adding A then B gives keys -1 and -2, so B runs before A.
            _counter -= 1
            _stack.Add(_counter, layer)
        End Sub

    End Class
End Namespace
