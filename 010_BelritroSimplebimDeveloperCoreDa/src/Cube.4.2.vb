#Region "Imports"

Imports System.Reflection
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Drawing

#End Region

Partial Public NotInheritable Class Cube
    Implements IDisposable,
               ReferenceGeometry.IWithAppearance3D

#Region "Fields"
    Private _identificationSources As CubeIdentificationSourceCollection
    Private _identities As CubeIdentityCollection
    Private _classifications As CubeClassificationCollection
    Private _appearance3DOverride As ReferenceGeometry.Appearance3D
    Private _referenceGeometries As ReferenceGeometryCollection
    Private _appearances3D As Appearance3DCollection
    Private _cubeGeometryMemory As CubeGeometryMemory
    Private _geometryStorageType As GeometryStorageType
    Private _eventsSuspended As Boolean
    Private _isLoading As Boolean
#End Region

#Region "Events"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Close notifications are dropped, not queued, while events are suspended or the cube is
    ''' loading, so handlers never see closes that happen in those windows.
    ''' </summary>
    Friend Sub OnBeforeModelClose(ByVal key As ModelKey)

        If Me._eventsSuspended Then
            Return
        End If
        If Me._isLoading Then
            Return
        End If
        Dim e As ModelEventArgs = New DataModel.ModelEventArgs(key)
        RaiseEvent BeforeModelClose(Me, e)

    End Sub

    Friend Sub OnModelClosed(ByVal key As ModelKey)

        If Me._eventsSuspended Then
            Return
        End If
        If Me._isLoading Then
            Return
        End If
        Dim e As ModelEventArgs = New DataModel.ModelEventArgs(key)
        RaiseEvent ModelClosed(Me, e)

    End Sub

    ''' <summary>
    ''' Appearance changes made during suspension or loading are lost to listeners, and resuming
    ''' does not replay them.
    ''' </summary>
    Friend Sub OnAppearance3DChanged(a As Appearance3DChangedEventArgs)

        If Me._eventsSuspended Then
            Return
        End If
        If Me._isLoading Then
            Return
        End If
        RaiseEvent Appearance3DChanged(Me, a)

    End Sub
#End Region

#Region "Interface"

    Public ReadOnly Property IdentificationSources As CubeIdentificationSourceCollection
        Get
            Me.ValidateInstance()
            Return Me._identificationSources
        End Get
    End Property

    Public ReadOnly Property Identities As CubeIdentityCollection
        Get
            Me.ValidateInstance()
            Return Me._identities
        End Get
    End Property

    Public ReadOnly Property Classifications As CubeClassificationCollection
        Get
            Me.ValidateInstance()
            Return Me._classifications
        End Get
    End Property

    Public ReadOnly Property Metadata As Identification.MetadataCollection
        Get
            Me.ValidateInstance()
            Return Me._metaData
        End Get
    End Property

    Public ReadOnly Property Appearances3D As Appearance3DCollection
        Get
            Me.ValidateInstance()
            Return (Me._appearances3D)
        End Get
    End Property

    Public ReadOnly Property ReferenceGeometries As ReferenceGeometryCollection
        Get
            Me.ValidateInstance()
            Return (Me._referenceGeometries)
        End Get
    End Property

    Public Property ReferenceGeometryStorageType As GeometryStorageType
        Get
            Me.ValidateInstance()
            Return (Me._geometryStorageType)
        End Get
        Set(value As GeometryStorageType)
            Me.ValidateInstance()
            Me._geometryStorageType = value
        End Set
    End Property

    ''' <summary>
    ''' Default is reported as Native; any other stored value is returned unchanged.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometryStorageTypeResolved As GeometryStorageType
        Get
            Me.ValidateInstance()

            If (Me._geometryStorageType = GeometryStorageType.[Default]) Then
                Return GeometryStorageType.Native
            Else
                Return (Me._geometryStorageType)
            End If

        End Get
    End Property

    ''' <summary>
    ''' The setter rejects Nothing with a NullReferenceException, so once assigned the value can
    ''' never become Nothing again through this property.
    ''' </summary>
    Public Property NullAppearance3D As Appearance3D
        Get
            Me.ValidateInstance()
            Return (Me._nullAppearance3D)
        End Get
        Set(value As ReferenceGeometry.Appearance3D)
            Me.ValidateInstance()
            If (value Is Nothing) Then
                Throw New NullReferenceException(ILang.Translator.Translate(2830))
            Else
                Me._nullAppearance3D = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The cube is the root of the appearance hierarchy, so it never has a parent.
    ''' </summary>
    Public ReadOnly Property HasAppearance3DParent As Boolean Implements IWithAppearance3D.HasAppearance3DParent
        Get
            Me.ValidateInstance()
            Return False
        End Get
    End Property

    Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
        Get
            Me.ValidateInstance()
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property HasAppearance3DOverride As Boolean
        Get
            Me.ValidateInstance()
            Return Not (Me._appearance3DOverride Is Nothing)
        End Get
    End Property

    Public ReadOnly Property Appearance3DOverride As Appearance3D
        Get
            Me.ValidateInstance()
            Return (Me._appearance3DOverride)
        End Get
    End Property

    ''' <summary>
    ''' The key must already exist in Appearances3D, and the override holds that collection's
    ''' instance. An empty key throws ArgumentNullException.
    ''' </summary>
    Public Sub SetAppearance3DOverride(ByVal key As String) Implements IWithAppearance3D.SetAppearance3DOverride
        Me.ValidateInstance()
        If String.IsNullOrEmpty(key) Then
            Throw New ArgumentNullException(ILang.Translator.Translate(2946), ILang.Translator.Translate(2992))
        End If
        If Not Me.Appearances3D.Contains(key) Then
            Throw New ArgumentException(ILang.Translator.Translate(3002) & key & ILang.Translator.Translate(3064), ILang.Translator.Translate(3100))
        End If
        Me.RemoveAppearance3DOverride()
        Me._appearance3DOverride = Me.Appearances3D(key)
    End Sub

    Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride
        Me.ValidateInstance()
        If (Not Me._appearance3DOverride Is Nothing) Then
            Me._appearance3DOverride = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only the override is consulted; NullAppearance3D is not a fallback. On False the ByRef
    ''' argument keeps whatever value the caller passed in.
    ''' </summary>
    Public Function TryGetAppearance3DColor(ByRef color As Color) As Boolean Implements IWithAppearance3D.TryGetAppearance3DColor
        Me.ValidateInstance()
        If Me._appearance3DOverride Is Nothing Then
            Return False
        End If
        If (Me.Appearance3DOverride.HasColor) Then
            color = Me.Appearance3DOverride.Color
            Return True
        End If
        Return False
    End Function

    Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean Implements IWithAppearance3D.TryGetAppearance3DTransparency
        Me.ValidateInstance()
        If Me._appearance3DOverride Is Nothing Then
            Return False
        End If
        If (Me.Appearance3DOverride.HasTransparency) Then
            transparency = Me.Appearance3DOverride.Transparency
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' This is the one member here that does not call ValidateInstance.
    ''' </summary>
    Friend ReadOnly Property GeometryMemory As CubeGeometryMemory
        Get
            Return Me._cubeGeometryMemory
        End Get
    End Property

    Public Sub PurgeStrings()
        Me.ValidateInstance()
        Me.EmbeddedStrings.Pool.Purge()
    End Sub

    ''' <summary>
    ''' A fresh Guid per call keeps names unique within the process folder. A null or empty
    ''' extension falls back to the translated default, and the folders are created before the
    ''' path is returned.
    ''' </summary>
    Public Shared Function GetTempFile(Optional ByVal extension As String = Nothing) As String
        If String.IsNullOrEmpty(extension) Then
            extension = ILang.Translator.Translate(3110)
        End If
        Return String.Format(ILang.Translator.Translate(3120), GetTempFolder(True), Guid.NewGuid(), extension)
    End Function

    ''' <summary>
    ''' The prefix test is case-insensitive and passes False so that checking a path never
    ''' creates folders; null or empty input returns False.
    ''' </summary>
    Public Shared Function IsTempFile(ByVal file As String) As Boolean
        If String.IsNullOrEmpty(file) Then
            Return False
        End If
        Return file.ToLower().StartsWith(GetTempFolder(False).ToLower())
    End Function

    ''' <summary>
    ''' Builds the temp path one level at a time under LocalApplicationData, then a per major
    ''' assembly version folder, then a per process name folder. Each level is created in order
    ''' when createIfMissing is True. When it is False nothing is touched on disk, but the same
    ''' path is still returned.
    ''' </summary>
    Public Shared Function GetTempFolder(ByVal createIfMissing As Boolean) As String
        Dim a As Assembly
        Dim ai As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Dim tempFolder As String

        tempFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        tempFolder = String.Format(ILang.Translator.Translate(3146), tempFolder)
        CheckTempFolder(tempFolder, createIfMissing)
        tempFolder = String.Format(ILang.Translator.Translate(3166), tempFolder)
        CheckTempFolder(tempFolder, createIfMissing)

        a = GetType(Cube).Assembly
        ai = New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(a)

        ' The major version alone is used, so builds that share a major version share one temp
        ' folder.
        tempFolder = String.Format(ILang.Translator.Translate(3198), tempFolder, ai.Version.Major)
        CheckTempFolder(tempFolder, createIfMissing)
        tempFolder = String.Format(ILang.Translator.Translate(3252), tempFolder, Process.GetCurrentProcess().ProcessName)
        CheckTempFolder(tempFolder, createIfMissing)

        Return tempFolder

    End Function

    ''' <summary>
    ''' Returns False whenever createIfMissing is False, even if the folder exists, so the
    ''' result means "exists after creation" only in create mode.
    ''' </summary>
    Private Shared Function CheckTempFolder(ByVal folder As Object, ByVal createIfMissing As Boolean) As Boolean

        Dim dir As IO.DirectoryInfo

        If Not createIfMissing Then Return False

        dir = New IO.DirectoryInfo(CStr(folder))
        If dir.Exists Then Return True

        IO.Directory.CreateDirectory(CStr(folder))

        dir = New IO.DirectoryInfo(CStr(folder))
        Return (dir.Exists)

    End Function
#End Region

#Region "Event Suspension"

    ''' <summary>
    ''' Suspension is a flag, not a counter: one ResumeEvents call undoes any number of
    ''' SuspendEvents calls, so nested suspenders must coordinate.
    ''' </summary>
    Public Sub SuspendEvents()
        Me.ValidateInstance()
        Me._eventsSuspended = True
    End Sub

    Public Sub ResumeEvents()
        Me.ValidateInstance()
        Me._eventsSuspended = False
    End Sub

    Public ReadOnly Property IsSuspendedEvents As Boolean
        Get
            Me.ValidateInstance()
            Return Me._eventsSuspended
        End Get
    End Property

#End Region

End Class
