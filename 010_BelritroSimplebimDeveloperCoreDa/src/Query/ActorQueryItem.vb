' Represents a query item that matches one actor, and writes itself into a stream as a tagged
' subsection holding the actor key's integer value. Equality and Clone both rely only on that key.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Query
''' <summary>
''' Query Item for a specific Actor.
''' </summary>
Public NotInheritable Class ActorQueryItem
    Inherits RowQueryItem


    Friend Sub New(actorKey As ActorKey)
        Me.Item = actorKey
    End Sub

    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
        '1 byte Query Item Type
        Dim actorItemSection = New StreamSectionWriter(CByte(35), section)
        ' The payload is the key's Int32 value alone, written after the type tag.
        actorItemSection.WriteInt32(Me.Item.Value)
        actorItemSection.Close()
    End Sub

    Public ReadOnly Property Item As ActorKey

    Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean
        ' An item of any other query type is never equal, even when it carries the same number.
        If TypeOf other IsNot ActorQueryItem Then Return False
        Return Item = DirectCast(other, ActorQueryItem).Item
    End Function

    Public Overrides Function Clone() As QueryItemBase
        Return New ActorQueryItem(Item)
    End Function

End Class
End Namespace
