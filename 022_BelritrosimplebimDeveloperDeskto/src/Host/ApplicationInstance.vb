' Missing from the first commit: Host.ApplicationInstance, which paletteEventViewer reads for the
' working set of the running program (CurrentProcess.Info.WorkingSet, in bytes).
Namespace Host

    Friend NotInheritable Class ApplicationInstance

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property CurrentProcess As ApplicationProcess
            Get
                Return New ApplicationProcess()
            End Get
        End Property

    End Class

    Friend NotInheritable Class ApplicationProcess

        Friend ReadOnly Property Info As ApplicationProcess
            Get
                Return Me
            End Get
        End Property

        Friend ReadOnly Property WorkingSet As Long
            Get
                Return Process.GetCurrentProcess().WorkingSet64
            End Get
        End Property

    End Class

End Namespace
