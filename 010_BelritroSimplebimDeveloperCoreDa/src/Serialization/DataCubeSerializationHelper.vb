Namespace Serialization
    ''' <summary>
    ''' Written from its user RefMesh (it was defined nowhere): the width in which a count is
    ''' written to a mesh stream.
    ''' </summary>
    Friend NotInheritable Class DataCubeSerializationHelper

        Friend Enum Int32OrInt16Switch
            SwitchToInt8
            SwitchToInt16
            SwitchToInt32
        End Enum

    End Class
End Namespace
