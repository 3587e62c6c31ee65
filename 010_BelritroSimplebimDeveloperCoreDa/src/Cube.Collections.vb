#Region "Imports"

Imports JalroNia.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings

#End Region

Partial Public NotInheritable Class Cube
    Implements IWithAppearance3D, IWithAppearance2D, IDisposable

#Region "Fields"

    ''' <summary>
    '''     The <see cref="CubeModelCollection" /> of models in this <see cref="Cube" />.
    ''' </summary>
    Private _models As CubeModelCollection

    ''' <summary>
    '''     The identification system providing unique identification of objects within this <see cref="Cube" />.
    ''' </summary>
    Private _identificationSources As CubeIdentificationSourceCollection

    ''' <summary>
    '''     The <see cref="CubeIdentificationSchemaCollection" /> contained in the <see cref="Cube" />. Allows definition of
    '''     multiple identification systems.
    ''' </summary>
    Private _identificationSchemas As CubeIdentificationSchemaCollection

    ''' <summary>
    '''     The collection of identification items that form a quick access to additional object identity.
    ''' </summary>
    Private _identities As CubeIdentityCollection

    ''' <summary>
    '''     The collection of object classifications.
    ''' </summary>
    Private _classifications As CubeClassificationCollection

    ''' <summary>
    '''     Backing field for <see cref="NullAppearance3D" />.
    ''' </summary>
    Private _nullAppearance3D As Appearance3D

    ''' <summary>
    '''     Backing field for <see cref="NullAppearance2D" />.
    ''' </summary>
    Private _nullAppearance2D As Appearance2D

    ''' <summary>
    '''     The collection of <see cref="ReferenceGeometryBase" /> contained in the <see cref="Cube" />.
    ''' </summary>
    Private _referenceGeometries As ReferenceGeometryCollection

    ''' <summary>
    '''     The collection of <see cref="Appearance2D" /> for setting the default appearance of <see cref="ReferenceGeometry2D" />.
    ''' </summary>
    Private _appearances2D As Appearance2DCollection

    ''' <summary>
    '''     The collection of <see cref="Appearance3D" /> for setting the default appearance of <see cref="ReferenceGeometry3D" />.
    ''' </summary>
    Private _appearances3D As Appearance3DCollection

    ''' <summary>
    '''     The metadata of this <see cref="Cube" />.
    ''' </summary>
    Private _metadata As MetadataCollection

    ''' <summary>
    '''     The <see cref="CubeSettings" /> for this <see cref="Cube" />.
    ''' </summary>
    Private _settings As CubeSettings

    ''' <summary>
    '''     Backing field for <see cref="ReferenceGeometryStorageType" />.
    ''' </summary>
    Private _referenceGeometryStorageType As GeometryStorageType

    ''' <summary>
    '''     When set, no model events are raised.
    ''' </summary>
    Private _eventsSuspended As Boolean

    ''' <summary>
    '''     When set, no model events are raised.
    ''' </summary>
    Private _isDisposed As Boolean

#End Region

#Region "Methods"

    ''' <summary>
    ''' Optimizes this <see cref="Cube" />.
    ''' </summary>
    Public Sub Optimize()
        Dim timer As Stopwatch = New Stopwatch()
        Dim size As Long = 0

        ' t0pjjfbjZB runs before any collection is touched. Every accessor in this class calls it
        ' first as well, so new members should keep the same order.
        ThrowIfDisposed()
        ' The timer starts after t0pjjfbjZB, so that call is not included in the logged elapsed
        ' time.
        timer.Start()

        For Each model As Model In Models
            For Each table As Table In model.Tables
                table.Optimize()
            Next
        Next

        timer.Stop()
        ' Elapsed time is passed first and total size second (no table or geometry here reports a
        ' size, so it stays 0); the placeholders in message 34930 must match this order.
        Trace.WriteLine(String.Format(Msg.GetMessage(34930), timer.Elapsed.ToString(), size.ToString()))
        timer = Nothing
    End Sub

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Close this object.
    ''' </summary>
    Public Sub Close()
        ' Close is only an alias for Dispose, so any cleanup Close should perform belongs in
        ' Dispose.
        Dispose()
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Contact address (web, e-mail or other) stored in <see cref="Metadata"/>. Convenience Property.
    ''' </summary>
    Public Property Address() As String
        Get
            ' The getter returns an empty string when the key is absent, never Nothing. An unset
            ' address therefore reads the same as one set to Nothing or to an empty string.
            Dim res As String = String.Empty
            ThrowIfDisposed()
            Dim value As String = String.Empty
            If Me.Metadata.TryGetValue(CubeMetadataStandard.CreatedByAddress, value) Then
                res = value
            End If
            Return res
        End Get

        Set(value As String)
            ThrowIfDisposed()
            ' Nothing is stored as an empty string, so the address entry written here never holds
            ' a null value.
            Me.Metadata.SetItem(CubeMetadataStandard.CreatedByAddress, If(value, ""))
        End Set
    End Property

    ''' <summary>
    ''' Raises the <see cref="ModelAdded"/> event.
    ''' </summary>
    ''' <param name="modelKey"></param>
    Friend Sub RaiseModelAdded(modelKey As ModelKey)
        ' Either flag on its own suppresses the event. All three raisers check both flags the same
        ' way, so suppression applies equally to add and close notifications.
        If _eventsSuspended Then
            Return
        End If
        If _isDisposed Then
            Return
        End If

        ' Handlers run synchronously on the caller's thread before this method returns. With no
        ' subscribers, RaiseEvent does nothing.
        RaiseEvent ModelAdded(Me, New ModelEventArgs(modelKey))
    End Sub

    ''' <summary>
    ''' Raises the <see cref="BeforeModelClose"/> event.
    ''' </summary>
    Friend Sub RaiseBeforeModelClose(modelKey As ModelKey)
        If _eventsSuspended Then
            Return
        End If
        If _isDisposed Then
            Return
        End If

        ' Raised before removal, so handlers can still reach the model through Models under this
        ' key.
        RaiseEvent BeforeModelClose(Me, New ModelEventArgs(modelKey))
    End Sub

    ''' <summary>
    ''' Raises the <see cref="ModelClosed"/> event.
    ''' </summary>
    Friend Sub RaiseModelClosed(modelKey As ModelKey)
        If _eventsSuspended Then
            Return
        End If
        If _isDisposed Then
            Return
        End If

        ' Raised after removal, so handlers should not expect to find the model in Models under
        ' this key.
        RaiseEvent ModelClosed(Me, New ModelEventArgs(modelKey))
    End Sub

    ''' <summary>
    ''' The <see cref="CubeModelCollection"/> of <see cref="Model"/> in this <see cref="Cube"/>.
    ''' </summary>
    Public ReadOnly Property Models() As CubeModelCollection
        Get
            ThrowIfDisposed()
            Return _models
        End Get
    End Property

    ''' <summary>
    ''' The identification system providing unique identification of objects within this <see cref="Cube"/>.
    ''' </summary>
    Public ReadOnly Property IdentificationSources() As CubeIdentificationSourceCollection
        Get
            ThrowIfDisposed()
            Return _identificationSources
        End Get
    End Property

    ''' <summary>
    ''' The <see cref="CubeIdentificationSchemaCollection"/> contained in the <see cref="Cube"/>. Allows definition of multiple identification systems.
    ''' </summary>
    Public ReadOnly Property IdentificationSchemas() As CubeIdentificationSchemaCollection
        Get
            ThrowIfDisposed()
            Return _identificationSchemas
        End Get
    End Property

    ''' <summary>
    ''' The collection of identification items that form a quick access to additional object identity.
    ''' </summary>
    Public ReadOnly Property Identities() As CubeIdentityCollection
        Get
            ThrowIfDisposed()
            Return _identities
        End Get
    End Property

    ''' <summary>
    ''' The collection of object classifications.
    ''' </summary>
    Public ReadOnly Property Classifications() As CubeClassificationCollection
        Get
            ThrowIfDisposed()
            Return _classifications
        End Get
    End Property

    ''' <summary>
    ''' The metadata of this <see cref="Cube"/>.
    ''' </summary>
    Public ReadOnly Property Metadata() As MetadataCollection
        Get
            ThrowIfDisposed()
            Return _metadata
        End Get
    End Property

    ''' <summary>
    ''' The <see cref="CubeSettings"/> for this <see cref="Cube"/>.
    ''' </summary>
    Public ReadOnly Property Settings() As CubeSettings
        Get
            ThrowIfDisposed()
            Return _settings
        End Get
    End Property

    ''' <summary>
    ''' The collection of <see cref="Appearance2D"/> for setting the default appearance of <see cref="ReferenceGeometry2D"/>.
    ''' </summary>
    Public ReadOnly Property Appearances2D() As Appearance2DCollection
        Get
            ThrowIfDisposed()
            Return _appearances2D
        End Get
    End Property

    ''' <summary>
    ''' The collection of <see cref="Appearance3D"/> for setting the default appearance of <see cref="ReferenceGeometry3D"/>.
    ''' </summary>
    Public ReadOnly Property Appearances3D() As Appearance3DCollection
        Get
            ThrowIfDisposed()
            Return _appearances3D
        End Get
    End Property

    ''' <summary>
    ''' The collection of <see cref="ReferenceGeometryBase"/> contained in this <see cref="Cube"/>.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometries() As ReferenceGeometryCollection
        Get
            ThrowIfDisposed()
            Return _referenceGeometries
        End Get
    End Property

    ''' <summary>
    ''' The location of storage of <see cref="ReferenceGeometryBase"/> contained in the <see cref="Cube"/>.
    ''' </summary>
    Public Property ReferenceGeometryStorageType() As GeometryStorageType
        Get
            ThrowIfDisposed()
            Return _referenceGeometryStorageType
        End Get
        Set(value As GeometryStorageType)
            ThrowIfDisposed()
            ' The raw value is stored as given, including Default. Resolution happens only when
            ' ReferenceGeometryStorageTypeResolved is read, so this getter can still return
            ' Default.
            _referenceGeometryStorageType = value
        End Set
    End Property

    ''' <summary>
    ''' The resolved location of storage of <see cref="ReferenceGeometryBase"/> contained in the <see cref="Cube"/>.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometryStorageTypeResolved() As GeometryStorageType
        Get
            Dim res As GeometryStorageType
            ThrowIfDisposed()
            ' Default is never returned from here; it resolves to Compressed. For example, a
            ' stored Default gives Compressed, and a stored non-Default value is returned
            ' unchanged, so callers always get a concrete storage location.
            If _referenceGeometryStorageType <> GeometryStorageType.Default Then
                res = _referenceGeometryStorageType
            Else
                res = GeometryStorageType.Compressed
            End If
            Return res
        End Get
    End Property

    ''' <summary>
    ''' The <see cref="Appearance3D"/> used for null <see cref="ReferenceGeometry3D"/>.
    ''' </summary>
    Public Property NullAppearance3D() As Appearance3D
        Get
            ThrowIfDisposed()
            Return _nullAppearance3D
        End Get
        Set(value As Appearance3D)
            ThrowIfDisposed()
            ' Nothing is rejected before assignment, so the previous appearance stays in place
            ' when the setter throws.
            If value Is Nothing Then
                Throw New NullReferenceException(Msg.GetMessage(35042))
            Else
                _nullAppearance3D = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The <see cref="Appearance2D"/> used for null <see cref="ReferenceGeometry2D"/>.
    ''' </summary>
    Public Property NullAppearance2D() As Appearance2D
        Get
            ThrowIfDisposed()
            Return _nullAppearance2D
        End Get
        Set(value As Appearance2D)
            ThrowIfDisposed()
            ' Nothing is rejected before assignment, so the previous appearance stays in place
            ' when the setter throws.
            If value Is Nothing Then
                Throw New NullReferenceException(Msg.GetMessage(35042))
            Else
                _nullAppearance2D = value
            End If
        End Set
    End Property

#End Region
End Class
