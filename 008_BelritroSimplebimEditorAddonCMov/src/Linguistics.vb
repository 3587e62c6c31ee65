' Missing from the first commit: the member names BindingExtensions binds the timeline to. They name
' the properties of Task (appointments) and Resource (owners) that the calendar reads.
Namespace Linguistics.Context.Language.Code.[Shared]

    Friend NotInheritable Class Linguistic
        Friend Const NAME As String = "Name"
        ' A task's owner key: the key of its resource.
        Friend Const GUID As String = "OwnerKey"
    End Class

    Friend NotInheritable Class Geometric
        ' An owner's key: the resource's key.
        Friend Const GUID As String = "Key"
    End Class

End Namespace

Namespace Linguistics.Context.Language.Code.Editor.Addon.CMovie

    Friend NotInheritable Class Scheduling
        Friend Const START_PLANNED As String = "PlannedStartTime"
        Friend Const END_PLANNED As String = "PlannedEndTime"
    End Class

End Namespace
