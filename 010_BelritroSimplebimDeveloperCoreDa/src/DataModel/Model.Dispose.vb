Option Strict On
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings


Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of Model)


#Region "Constructor/Destructor"

    ''' <summary>
    ''' Removes all child objects and frees used unmanaged resources
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> Public Sub Dispose() Implements IDisposable.Dispose
        ' Repeated calls return here, so disposing twice has no further effect and raises Disposed
        ' only once.
        If Me.IsDisposed Then
            Exit Sub
        End If

        If _cube IsNot Nothing AndAlso Not _cube.IsDisposed Then
            ' The cube is told before any child is freed, so handlers still see the model with its
            ' key and collections intact.
            _cube.OnBeforeModelClose(Me.Key)
        End If

        '***** remove (disposing) all children ************************************************
        ' (only cleaning up resources that need to be freed explicitly as others will be
        ' removed/disposed automatically by the GC)

        ' free manage children
        _settings = Nothing
        If _tables IsNot Nothing Then
            _tables.Dispose()
            _tables = Nothing
        End If
        _metadata = Nothing

        If _cube IsNot Nothing Then
            If _cube.IsDisposed Then
                Trace.WriteLine("")
            Else
                ' A failure while detaching from the reference geometry is only traced, so the
                ' model is still removed from the cube's model list below.
                Try
                    If Me.HasReferenceGeometry3D Then
                        Me.ReferenceGeometry3D.GetModels().Remove(Me)
                        ' The geometry is dropped from the cube only once no model uses it any
                        ' more.
                        If Me.ReferenceGeometry3D.GetModels().Count = 0 AndAlso _cube.ReferenceGeometries IsNot Nothing Then
                            _cube.ReferenceGeometries.Remove(Me.ReferenceGeometry3DKey.Value)
                        End If
                    End If
                Catch ex As Exception
                    Trace.WriteLine("")
                End Try

                ' Done last in this branch, after the selection and geometry no longer point to
                ' this model.
                _cube.Models.RemoveInner(Me)
            End If
        End If

        _appearance3DOverride = Nothing
        _appearance2DOverride = Nothing

        If _classifications IsNot Nothing Then
            _classifications.Dispose()
            _classifications = Nothing
        End If

        If _cube IsNot Nothing AndAlso Not _cube.IsDisposed Then
            _cube.OnModelClosed(Me.Key)
            _cube = Nothing
        End If

        '***** finalize removing ***********************************************************
        _isDisposed = True

        ' inform dependant objects about being disposed
        RaiseEvent Disposed(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' The event raised if the model is disposed
    ''' </summary>
    Public Event Disposed As DisposedEventHandler


    ''' <summary>
    ''' throws <see cref="ObjectDisposedException"/> if called after dispose
    ''' </summary>
    Private Sub ThrowIfDisposed()
        ' Call this at the start of any member that needs the freed children, since Dispose sets
        ' them to Nothing.
        If Me.IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.FullName)
        End If
    End Sub
#End Region


End Class
End Namespace
