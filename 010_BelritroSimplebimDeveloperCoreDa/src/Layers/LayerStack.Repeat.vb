' Keeps layer modules in a stack and runs each one's Process on a data model, applying the most
' recently added layer first.
Namespace Layers
    Public NotInheritable Class LayerStack
        Private layers As SortedDictionary(Of Integer, ILayerModule)
        Private layerIndex As Integer
        Public Sub New()
            layers = New SortedDictionary(Of Integer, ILayerModule)
        End Sub

        Public Sub ApplyToOriginal(originalDataModel As DataModel.Model)
            For Each kvp As KeyValuePair(Of Integer, ILayerModule) In layers
                kvp.Value.Process(originalDataModel)
            Next
        End Sub

        Public Sub Add(layer As ILayerModule)
            ' Keys go -1, -2, -3 as layers are added, so the ascending SortedDictionary order in
            ' ApplyToOriginal visits the newest layer first.
            layerIndex -= 1
            layers.Add(layerIndex, layer)
        End Sub

    End Class

End Namespace
