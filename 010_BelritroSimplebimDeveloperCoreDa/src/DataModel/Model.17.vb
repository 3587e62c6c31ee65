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
            _cube.OnModelDisposing(Me.Key)
        End If

        '***** remove (disposing) all children ************************************************
        ' (only cleaning up resources that need to be freed explicitly as others will be
        ' removed/disposed automatically by the GC)

        ' free manage children
        If yXLmXwiV7U IsNot Nothing Then
            yXLmXwiV7U.Dispose()
            yXLmXwiV7U = Nothing
        End If
        If mTags IsNot Nothing Then
            mTags.Dispose()
            mTags = Nothing
        End If
        If _tables IsNot Nothing Then
            _tables.Dispose()
            _tables = Nothing
        End If
        If _metadata IsNot Nothing Then
            _metadata.Dispose()
            _metadata = Nothing
        End If

        If _cube IsNot Nothing Then
            If _cube.IsDisposed Then
                Trace.WriteLine("")
            Else
                If _cube.ModelSelection IsNot Nothing AndAlso Not _cube.ModelSelection.IsDisposed Then
                    _cube.ModelSelection.Remove(Me)
                End If

                ' A failure while detaching from the reference geometry is only traced, so the
                ' model is still removed from the cube's model list below.
                Try
                    If Me.HasReferenceGeometry3D Then
                        Me.ReferenceGeometry3D.GetModels().Remove(Me)
                        ' The geometry is dropped from the cube only once no model uses it any
                        ' more.
                        If Me.ReferenceGeometry3D.GetModels().Count = 0 AndAlso _cube.ReferenceGeometries3D IsNot Nothing AndAlso Not _cube.ReferenceGeometries3D.IsDisposed Then
                            _cube.ReferenceGeometries3D.Remove(mKey)
                        End If
                    End If
                Catch ex As Exception
                    Trace.WriteLine("")
                End Try

                ' Done last in this branch, after the selection and geometry no longer point to
                ' this model.
                _cube.Models.Remove(Me)
            End If
        End If

        If mRelations IsNot Nothing Then
            mRelations.Dispose()
            mRelations = Nothing
        End If
        If mDerivedTables IsNot Nothing Then
            mDerivedTables.Dispose()
            mDerivedTables = Nothing
        End If

        If Me.HasReferenceGeometry3D Then
            Me.ReferenceGeometry3D.UnregisterModel(Me)
        End If

        ' -1 marks the model as having no key.
        mKey = -1
        yx3mJ3Lkhk = Nothing
        uYHmSfUIbL = Nothing
        mAppearance3DOverrideKey = Nothing
        mAppearance2DOverrideKey = Nothing

        If mSpatialIndex IsNot Nothing Then
            mSpatialIndex.Dispose()
            mSpatialIndex = Nothing
        End If
        If mQuantities IsNot Nothing Then
            mQuantities.Dispose()
            mQuantities = Nothing
        End If
        If mClassifications IsNot Nothing Then
            mClassifications.Dispose()
            mClassifications = Nothing
        End If

        If _cube IsNot Nothing AndAlso Not _cube.IsDisposed Then
            _cube.OnModelDisposed(Me.Key)
            _cube = Nothing
        End If

        If mCalculationManager IsNot Nothing Then
            mCalculationManager.Dispose()
            mCalculationManager = Nothing
        End If
        If mDecimator IsNot Nothing Then
            mDecimator.Dispose()
            mDecimator = Nothing
        End If

        ' Leaves the model closed and unloaded, so its state flags match a freed model.
        mIsClosed = True
        mIsLoaded = False
        mReferenceGeometryPath = Nothing

        '***** finalize removing ***********************************************************
        OxGqrjlUv8 = True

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
