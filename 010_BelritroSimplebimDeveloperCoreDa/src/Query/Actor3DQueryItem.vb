' Selects a single 3D actor by its key as a row query item. It writes itself as a nested stream
' section with tag 35 that holds the key's integer value. Two items are equal when their keys are
' equal, and a clone wraps the same key.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query

    Partial Public NotInheritable Class Actor3DQueryItem
        Inherits RowQueryItem

        Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
            Dim actorSection As New StreamSectionWriter(35, section)

            actorSection.WriteInt32(Item.Value)

            actorSection.Close()
        End Sub

        Public ReadOnly Property Item As Actor3DKey

        Friend Sub New(item As Actor3DKey)
            Me.Item = item
        End Sub

        Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean
            ' Any other item type, including Nothing, returns False here, so the implicit cast
            ' below only ever sees an Actor3DQueryItem.
            If TypeOf other IsNot Actor3DQueryItem Then
                Return False
            End If
            Dim otherClassifiedTables As Actor3DQueryItem = other

            Return Item = otherClassifiedTables.Item
        End Function

        Public Overrides Function Clone() As QueryItemBase
            Return New Actor3DQueryItem(Item)
        End Function

    End Class

End Namespace
