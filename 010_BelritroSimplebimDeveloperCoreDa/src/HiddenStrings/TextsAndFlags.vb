Namespace Global.c37dTWjlBlLpZHqC5OY
    ''' <summary>
    ''' Stand-in for the hidden-string helper that the callers name and no file defines. It decodes
    ''' nothing: a text id gives a stable GUID-shaped text made from the number, and a flag id gives
    ''' False.
    ''' </summary>
    Friend Module I4lOXFjSJN0Jo1qOKSQ

        Friend Function TQZ8TEcGv(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

        Friend Function R15jTH0H4(ByVal id As Integer) As Boolean
            Return False
        End Function

    End Module
End Namespace
