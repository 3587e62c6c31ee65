' Releases everything a Cube owns when it is disposed: its models, identification sources, schemas
' and identities, classifications, the four shared 3D and 2D appearances, the 3D appearance
' collection, reference geometries and storage. Each member is released and then set to Nothing,
' so nothing is left to release on a later pass. A cube flagged as hidden is only marked disposed
' and keeps all of its members. ThrowDisposedException gives other members a guard that throws
' once the cube reports itself disposed.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Streaming
Imports Belritro.Simplebim.Developer.Core.Progress
Partial Public NotInheritable Class Cube
    Implements DataCube.ReferenceGeometry.IWithAppearance3D
    Implements DataCube.ReferenceGeometry.IWithAppearance2D
    Implements IDisposable

#Region "Private fields"

    ''' <summary>
    ''' The flag, that is active (= True) when the current Cube is merged into another Cube (thus, into the merging Cube).
    ''' The Cube is not accessible.
    ''' </summary>
    Private m_is_hidden As Boolean






#Region "Shared appearance"

    ''' <summary>
    ''' Shared 3D appearance of the cube, owned by it like the three appearance fields below and
    ''' released in Dispose.
    ''' </summary>
    Private m_shared_appearance_3d As DataCube.ReferenceGeometry.Appearance3D

    ''' <summary>
    ''' The shared appearance of selected elements.
    ''' </summary>
    Private m_shared_selection_appearance_3d As DataCube.ReferenceGeometry.Appearance3D

    Private m_shared_appearance_2d As DataCube.ReferenceGeometry.Appearance2D

    Private m_shared_selection_appearance_2d As DataCube.ReferenceGeometry.Appearance2D




#End Region

    ''' <summary>
    ''' Released after the reference geometries and before metadata and settings are dropped.
    ''' </summary>
    Private m_storage As CubeStorage



    ''' <summary>
    ''' Dispose raises the Disposed event only while this flag is False.
    ''' </summary>
    Private m_is_disposed As Boolean


#End Region

#Region "Events"

#End Region

#Region "Public interface"

    ''' <summary>
    ''' Releases the Cube from the memory. Activates an internal Finalize routine: the State flag will set to 'Finalized'.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Makes repeated Dispose calls do nothing.
        If IsDisposed Then
            Exit Sub
        End If

        ' A hidden cube only sets the disposed flag: no member is released and no Disposed event
        ' is raised.
        If m_is_hidden Then
            _isDisposed = True
            Exit Sub
        End If

        ' - Models 

        If _models IsNot Nothing Then
            _models.Dispose()
            _models = Nothing
        End If

        ' - Sources 

        If _identificationSources IsNot Nothing Then
            _identificationSources.Dispose()
            _identificationSources = Nothing
        End If

        If _identificationSchemas IsNot Nothing Then
            _identificationSchemas.Dispose()
            _identificationSchemas = Nothing
        End If

        If _identities IsNot Nothing Then
            _identities.Dispose()
            _identities = Nothing
        End If

        ' - Classifications 

        If _classifications IsNot Nothing Then
            _classifications.Dispose()
            _classifications = Nothing
        End If

        ' - Shared appearances 

        If m_shared_appearance_3d IsNot Nothing Then
            m_shared_appearance_3d.Dispose()
            m_shared_appearance_3d = Nothing
        End If

        If m_shared_selection_appearance_3d IsNot Nothing Then
            m_shared_selection_appearance_3d.Dispose()
            m_shared_selection_appearance_3d = Nothing
        End If

        If m_shared_appearance_2d IsNot Nothing Then
            m_shared_appearance_2d.Dispose()
            m_shared_appearance_2d = Nothing
        End If

        If m_shared_selection_appearance_2d IsNot Nothing Then
            m_shared_selection_appearance_2d.Dispose()
            m_shared_selection_appearance_2d = Nothing
        End If

        If _appearances3D IsNot Nothing Then
            _appearances3D.Dispose()
            _appearances3D = Nothing
        End If

        If _referenceGeometries IsNot Nothing Then
            ' Reference geometries are released through Destruct rather than Dispose.
            _referenceGeometries.Destruct()
            _referenceGeometries = Nothing
        End If

        If m_storage IsNot Nothing Then
            m_storage.Dispose()
            m_storage = Nothing
        End If

        ' - Metadata 

        _metadata = Nothing

        ' - Settings 

        _settings = Nothing

        ' The flag is set only after every owned member has been released.
        _isDisposed = True

        ' With this flag False, subscribers receive Disposed with the cube as sender and empty
        ' event arguments.
        If Not m_is_disposed Then
            RaiseEvent Disposed(Me, New System.EventArgs)
        End If
    End Sub


#End Region


    ''' <summary>
    ''' Guard for other members. It throws ObjectDisposedException named after the runtime type's
    ''' full name and otherwise returns without effect.
    ''' </summary>
    Private Sub ThrowDisposedException()
        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.FullName)
        End If
    End Sub

End Class
