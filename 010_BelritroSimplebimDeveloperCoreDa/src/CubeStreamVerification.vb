' Written from its one caller (Cube.vb, the stream constructor), which only creates the state next to
' _StreamVarificationInt32IDDictionary; nothing reads it yet, so it holds no members.
Friend NotInheritable Class CubeStreamVerification

    Friend Class VerificationState
    End Class

End Class
