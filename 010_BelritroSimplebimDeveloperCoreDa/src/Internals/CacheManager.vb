Namespace Global.Internals
    ''' <summary>
    ''' Stand-in for the hidden literal pool that ClassificationCollection reads and no file defines.
    ''' It decodes nothing: a literal gives a stable GUID-shaped text made from its number.
    ''' </summary>
    Friend NotInheritable Class CacheManager

        Friend NotInheritable Class Literals

            Friend Shared ReadOnly Property CH32 As String
                Get
                    Return String.Format("{0:X8}-0000-0000-0000-000000000000", 32)
                End Get
            End Property

        End Class

    End Class
End Namespace
