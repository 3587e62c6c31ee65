Namespace DataModel

    ''' <summary>
    ''' The metadata keys the model's Name and Address properties (Model.Properties.vb) store their values under;
    ''' defined nowhere, written from those callers and named after them.
    ''' </summary>
    Friend NotInheritable Class MetadataKey

        Friend Const ModelName As String = "ModelName"
        Friend Const ModelAddress As String = "ModelAddress"

    End Class

End Namespace
