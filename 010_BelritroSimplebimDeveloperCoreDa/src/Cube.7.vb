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

    ''' <summary>
    ''' The model collection the Cube consists of.
    ''' </summary>
    Private m_models As DataModel.CubeModelCollection

    ''' <summary>
    ''' The list of external source data repositories.
    ''' </summary>
    Private m_sources As CubeIdentificationSourceCollection

    Private m_schemas As Identification.CubeIdentificationSchemaCollection

    Private m_identities As Identification.CubeIdentityCollection

    Private m_classifications As Identification.CubeClassificationCollection

#Region "Shared appearance"

    Private m_shared_appearance_3d As DataCube.ReferenceGeometry.Appearance3D

    ''' <summary>
    ''' The shared appearance of selected elements.
    ''' </summary>
    Private m_shared_selection_appearance_3d As DataCube.ReferenceGeometry.Appearance3D

    Private m_shared_appearance_2d As DataCube.ReferenceGeometry.Appearance2D

    Private m_shared_selection_appearance_2d As DataCube.ReferenceGeometry.Appearance2D


    Private m_ref_geom As DataCube.ReferenceGeometry.ReferenceGeometryCollection

    Private m_appearances_3d As DataCube.ReferenceGeometry.Appearance3DCollection

#End Region

    Private m_storage As CubeStorage

    ''' <summary>
    ''' The metadata collection. Key-value pairs belonging to the Cube.
    ''' </summary>
    Private m_metadata As Identification.MetadataCollection

    ''' <summary>
    ''' The project-level settings.
    ''' </summary>
    Private m_settings As DataCube.Settings.CubeSettings

    ''' <summary>
    ''' Dispose sets the finalized flag on both paths, for a hidden Cube and for a full release.
    ''' </summary>
    Private m_is_disposed As Boolean
    Private m_is_finalized As Boolean


#End Region

#Region "Events"

#End Region

#Region "Public interface"

    ''' <summary>
    ''' Releases the Cube from the memory. Activates an internal Finalize routine: the State flag will set to 'Finalized'.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose may be called more than once, and once IsDisposed reports True the call does
        ' nothing.
        If IsDisposed Then
            Exit Sub
        End If

        ' A hidden Cube releases none of its members and only sets the finalized flag before
        ' returning.
        If m_is_hidden Then
            m_is_finalized = True
            Exit Sub
        End If

        ' - Models 

        If m_models IsNot Nothing Then
            m_models.Dispose()
            ' Clearing the field after release means the Nothing check skips this member if the
            ' routine reaches it again.
            m_models = Nothing
        End If

        ' - Sources 

        If m_sources IsNot Nothing Then
            m_sources.Dispose()
            m_sources = Nothing
        End If

        ' Each member is checked for Nothing, so a Cube whose collections were never created can
        ' still be disposed.
        If m_schemas IsNot Nothing Then
            m_schemas.Dispose()
            m_schemas = Nothing
        End If

        If m_identities IsNot Nothing Then
            m_identities.Dispose()
            m_identities = Nothing
        End If

        ' - Classifications 

        If m_classifications IsNot Nothing Then
            m_classifications.Dispose()
            m_classifications = Nothing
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

        If m_appearances_3d IsNot Nothing Then
            m_appearances_3d.Dispose()
            m_appearances_3d = Nothing
        End If

        If m_ref_geom IsNot Nothing Then
            m_ref_geom.Dispose()
            m_ref_geom = Nothing
        End If

        If m_storage IsNot Nothing Then
            m_storage.Dispose()
            m_storage = Nothing
        End If

        ' - Metadata 

        If m_metadata IsNot Nothing Then
            m_metadata.Dispose()
            m_metadata = Nothing
        End If

        ' - Settings 

        If m_settings IsNot Nothing Then
            m_settings.Dispose()
            m_settings = Nothing
        End If

        ' On the full path this flag is set only after every member has been released.
        m_is_finalized = True

        If Not m_is_disposed AndAlso Not m_is_finalized Then
            RaiseEvent Disposed(Me, New System.EventArgs)
        End If
    End Sub


#End Region


    ''' <summary>
    ''' This throws only when IsDisposed is True and otherwise returns without effect.
    ''' </summary>
    Private Sub ThrowDisposedException()
        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.FullName)
        End If
    End Sub

End Class
