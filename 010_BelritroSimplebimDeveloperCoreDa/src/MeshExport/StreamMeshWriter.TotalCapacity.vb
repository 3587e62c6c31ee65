Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.MeshExport
    Partial Friend NotInheritable Class StreamMeshWriter
        Inherits pInBCjeHVRaDP9KA7YS.drZhRiePTx5pySYfx9X

        ''' <summary>
        ''' Sums reserved capacity, not used length; a missing stream adds nothing, so the total is
        ''' 0 when none exist.
        ''' </summary>
        Private ReadOnly Property TotalCapacity As Long
            Get
                ' Long lets the total exceed Int32.MaxValue, e.g. five 1 GB streams.
                Dim total As Long = 0L
                If eIJuMbeBBv IsNot Nothing Then
                    total += eIJuMbeBBv.Capacity
                End If
                If DuVugJhqyb IsNot Nothing Then
                    total += DuVugJhqyb.Capacity
                End If
                If OEbuNZ64M2 IsNot Nothing Then
                    total += OEbuNZ64M2.Capacity
                End If
                If qROuiLE5k5 IsNot Nothing Then
                    total += qROuiLE5k5.Capacity
                End If
                If sCouEQjyUh IsNot Nothing Then
                    total += sCouEQjyUh.Capacity
                End If
                Return total
            End Get
        End Property

    End Class
End Namespace
