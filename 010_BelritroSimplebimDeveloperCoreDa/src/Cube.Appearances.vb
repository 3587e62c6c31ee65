Imports System.Drawing
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Application.Units
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Partial Public NotInheritable Class Cube
    Implements IWithAppearance3D
    Implements IWithAppearance2D
    Implements IDisposable

#Region "DOCUMENTION"

#End Region

#Region "FIELDS"

    ''' <summary>
    ''' Holds the Cube level global 3D appearance. Lowest priority appearance.
    ''' </summary>
    Private _appearance3D As Appearance3D

    ''' <summary>
    ''' Holds the Cube level global 2D appearance. Lowest priority appearance.
    ''' </summary>
    Private _appearance2D As Appearance2D

    ''' <summary>
    ''' The collection holding the strings in the current cube. It holds all strings ever used.
    ''' If a string is not used anymore or is duplicate, it can be purged by calling <see cref="PurgeStrings"/>!
    ''' </summary>
    Private _strings As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Indicates that the cube is being disposed. No events are raised then.
    ''' </summary>
    Private _isDisposing As Boolean

    ''' <summary>
    ''' Indicates that the cube is being loaded. No events are raised then.
    ''' </summary>
    Private _isLoadingProgress As Boolean

#End Region

#Region "EVENTS"

    ''' <summary>
    ''' Raises the <see cref="Appearance3DChanged"/> event to the outside unless the cube is being disposed or loaded.
    ''' </summary>
    Friend Sub RaiseAppearance3DChanged(ByVal e As Appearance3DChangedEventArgs)

        ' Both guards must come before RaiseEvent, so handlers are not called while the cube is
        ' disposing or loading.
        If Me._isDisposing Then Return

        If Me._isLoadingProgress Then Return

        RaiseEvent Appearance3DChanged(Me, e)

    End Sub

    ''' <summary>
    ''' Raises the <see cref="Appearance2DChanged"/> event to the outside unless the cube is being disposed or loaded.
    ''' </summary>
    Friend Sub RaiseAppearance2DChanged(ByVal e As Appearance2DChangedEventArgs)

        ' Same guards as the 3D event, disposing first and then loading.
        If Me._isDisposing Then Return
        If Me._isLoadingProgress Then Return
        RaiseEvent Appearance2DChanged(Me, e)

    End Sub

#End Region

#Region "PROPERTIES"

    ''' <summary>
    ''' Returns true if the level has a parent other than 3D object. If false, <see cref="Appearance3DParent"/> will
    ''' return nothing.
    ''' </summary>
    Public ReadOnly Property HasAppearance3DParent As Boolean Implements IWithAppearance3D.HasAppearance3DParent
        Get
            ' The cube is the top of the appearance hierarchy, so it never has a parent;
            ' TestDisposed still runs so a disposed cube throws here.
            ThrowIfDisposed()
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The 3D parent of this object. If there is no 3D appearance, nothing is returned.
    ''' </summary>
    Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
        Get
            ThrowIfDisposed()
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns True if the level has a 3D appearance assigned and the property Appearance3DOverride will return
    ''' something.
    ''' </summary>
    Public ReadOnly Property HasAppearance3DOverride As Boolean Implements IWithAppearance3D.HasAppearance3DOverride
        Get
            ThrowIfDisposed()
            Return Me._appearance3D IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the 3D appearance of this object if set. Otherwise nothing is returned.
    ''' </summary>
    Public ReadOnly Property Appearance3DOverride As Appearance3D Implements IWithAppearance3D.Appearance3DOverride
        Get
            ThrowIfDisposed()
            Return Me._appearance3D
        End Get
    End Property

    ''' <summary>
    ''' Sets the appearance3D of the object by key.
    ''' </summary>
    ''' <param name="key">The unique key of the appearance.</param>
    Public Sub SetAppearance3DOverride(ByVal key As String) Implements IWithAppearance3D.SetAppearance3DOverride
        ThrowIfDisposed()
        ' Because VB compares strings so that Nothing equals an empty string, an empty key is
        ' rejected here as well as a missing one.
        If key = Nothing Then Throw New ArgumentNullException(NameOf(key), "The key must be specified.")
        ' Both checks run before the current override is removed, so a bad key throws and leaves
        ' the existing override in place.
        If Not Me.Appearances3D.ContainsKey(key) Then Throw New ArgumentException("The " & NameOf(Appearances3D) & " collection does not contain the key """ & key & """.", NameOf(key))
        ' This only clears the field; no Appearance3DChanged event is raised here or by the
        ' assignment below.
        RemoveAppearance3DOverride()
        Me._appearance3D = Appearances3D.Item(key)
    End Sub

    ''' <summary>
    ''' Removes the 3D appearance override on the object. If removed, the <see cref="Appearance3DOverride"/> will
    ''' return nothing.
    ''' </summary>
    Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride

        ThrowIfDisposed()

        ' Returns early when there is nothing to clear, so calling this repeatedly is harmless.
        If Me._appearance3D Is Nothing Then Return
        Me._appearance3D = Nothing

    End Sub

    ''' <summary>
    ''' Stores the color of the appearance3D of the object if the appearance3D is set and defines a color.
    ''' </summary>
    ''' <param name="color">The color resolved.</param>
    ''' <returns>True if the color is strictly defined in the appearance3D, false otherwise.</returns>
    Public Function TryGetAppearance3DColor(ByRef color As Color) As Boolean Implements IWithAppearance3D.TryGetAppearance3DColor

        ThrowIfDisposed()

        ' When False is returned, the caller's color is left untouched, so callers must use the
        ' result before reading it.
        If Me._appearance3D IsNot Nothing Then
            If Me.Appearance3DOverride.DefinesColor Then
                color = Me.Appearance3DOverride.Color
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Stores the transparency of the appearance3D of the object if the appearance3D is set and defines a
    ''' transparency.
    ''' </summary>
    ''' <param name="transparency">The transparency resolved.</param>
    ''' <returns>True if the transparency is strictly defined in the 3D appearance.</returns>
    Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean _
        Implements IWithAppearance3D.TryGetAppearance3DTransparency

        ThrowIfDisposed()

        ' When False is returned, transparency keeps whatever value the caller passed in.
        If Me._appearance3D IsNot Nothing Then
            If Me.Appearance3DOverride.DefinesTransparency Then
                transparency = Me.Appearance3DOverride.Transparency
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the information about the 3D appearance of the item.
    ''' </summary>
    Public Function GetAppearance3DInfo() As Appearance3DInfo Implements IWithAppearance3D.GetAppearance3DInfo
        ' With no override, the info comes back as freshly constructed, with nothing resolved.
        Dim info As New Appearance3DInfo
        ResolveAppearance3DInfo(info)
        Return info
    End Function

    ''' <summary>
    ''' Resolves the 3D appearance of the current object as per the appearance of the Cube.
    ''' </summary>
    ''' <param name="info">The info to be resolved.</param>
    Friend Sub ResolveAppearance3DInfo(ByRef info As Appearance3DInfo) Implements IWithAppearance3D.ResolveAppearance3DInfo

        ' ByRef lets the appearance write into the caller's info; with no override the info is
        ' left exactly as passed.
        If Me._appearance3D Is Nothing Then Return

        Me._appearance3D.ResolveInfo(info)

    End Sub

    ''' <summary>
    ''' Returns true if the level has a parent other than 2D object. If false, <see cref="Appearance2DParent"/> will
    ''' return nothing.
    ''' </summary>
    Public ReadOnly Property HasAppearance2DParent As Boolean Implements IWithAppearance2D.HasAppearance2DParent
        Get
            ' The cube is the top of the 2D hierarchy as well, so there is never a parent.
            ThrowIfDisposed()
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The 2D parent of this object. If there is no 2D appearance, nothing is returned.
    ''' </summary>
    Public ReadOnly Property Appearance2DParent As IWithAppearance2D Implements IWithAppearance2D.Appearance2DParent
        Get
            ThrowIfDisposed()
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns True if the level has a 2D appearance assigned and the property Appearance2DOverride will return
    ''' something.
    ''' </summary>
    Public ReadOnly Property HasAppearance2DOverride As Boolean
        Get
            ThrowIfDisposed()
            Return Me._appearance2D IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the 2D appearance of this object if set. Otherwise nothing is returned.
    ''' </summary>
    Public ReadOnly Property Appearance2DOverride As Appearance2D
        Get
            ThrowIfDisposed()
            Return Me._appearance2D
        End Get
    End Property

    ''' <summary>
    ''' Stores a 2D appearance by key.
    ''' </summary>
    ''' <param name="key">The unique key of the appearance.</param>
    Public Sub SetAppearance2DOverride(ByVal key As String) Implements IWithAppearance2D.SetAppearance2DOverride
        ThrowIfDisposed()
        ' As in the 3D setter, an empty string counts as Nothing and is rejected.
        If key = Nothing Then Throw New ArgumentNullException(NameOf(key), "The key must be specified.")
        ' Validation comes before removal, so a failing key keeps the current 2D override.
        If Not Me.Appearances2D.ContainsKey(key) Then Throw New ArgumentException("The " & NameOf(Appearances2D) & " collection does not contain the key """ & key & """.", NameOf(key))
        RemoveAppearance2DOverride()
        Me._appearance2D = Appearances2D.Item(key)
    End Sub

    ''' <summary>
    ''' Removes the 2D appearance on the object. If removed, the <see cref="Appearance2DOverride"/> will
    ''' return nothing.
    ''' </summary>
    Public Sub RemoveAppearance2DOverride() Implements IWithAppearance2D.RemoveAppearance2DOverride

        ThrowIfDisposed()

        If Me._appearance2D Is Nothing Then Return
        Me._appearance2D = Nothing

    End Sub

    ''' <summary>
    ''' Returns the information about the appearance of the item. If no appearances can be obtained, the calling
    ''' function should NOT put some default values as when obtaining info on DataCube level.
    '''   GetAppearance2DInfo returns only real values stored in the appearance as most available in the hierarchy.
    '''   An application function it would call might use its own defaults, only if really no info was obtainable.
    ''' </summary>
    Public Function GetAppearance2DInfo() As Appearance2DInfo Implements IWithAppearance2D.GetAppearance2DInfo
        Dim info As New Appearance2DInfo
        ResolveAppearance2DInfo(info)
        Return info
    End Function

    ''' <summary>
    ''' Resolves the 2D appearance of the current object as per the appearance of the Cube.
    ''' </summary>
    ''' <param name="info">The info to be resolved.</param>
    Friend Sub ResolveAppearance2DInfo(ByRef info As Appearance2DInfo) Implements IWithAppearance2D.ResolveAppearance2DInfo
        ' This reads through Appearance2DOverride, which calls TestDisposed, while the 3D version
        ' reads the field directly.
        If Me._appearance2D Is Nothing Then Return
        Me.Appearance2DOverride.ResolveInfo(info)
    End Sub


#End Region

#Region "METHODS"


#End Region

#Region "STATIC MEMBERS"

    ''' <summary>
    ''' Returns the name of a temporary file. By default inside the temp folder.
    ''' </summary>
    Public Shared Function GetTempFile(Optional ByVal extension As String = Nothing) As String
        ' An empty string is treated like Nothing here, so both fall back to the cube file
        ' extension.
        If extension = Nothing Then extension = TextConstants.CubeFileExtension
        ' A new Guid on every call gives a distinct name each time within the same folder.
        Return String.Format(TextConstants.TempFileFormat, GetTempFolder(True), Guid.NewGuid, extension)
    End Function

    ''' <summary>
    ''' Returns true if the indicated item's location is the same location as used by Cube for temporary files.
    ''' </summary>
    ''' <param name="file">The file to be tested.</param>
    Public Shared Function IsTempFile(ByVal file As String) As Boolean
        ' Nothing and empty strings are never temp files.
        If file = Nothing Then Return False
        ' String.Equals is ordinal and case-sensitive, so paths that differ only in letter case or
        ' separators compare as different. The file's folder is compared with the temp folder itself.
        Return String.Equals(Path.GetDirectoryName(file), GetTempFolder(False).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
    End Function

    ''' <summary>
    ''' Explicit location to be static temp folder.
    ''' </summary>
    Private Shared _tempFolder As String

    ''' <summary>
    ''' Indicates if the temp folder is explicitly defined. This must be always SHARED for all cube instanced and
    ''' so it must be done at the STATIC level.
    ''' </summary>
    Private Shared _explicitTempFolder As Boolean

    ''' <summary>
    ''' Sets the temp folder explicitly to the item if the item is an existing directory. Returns true if the
    ''' temp folder was set.
    ''' </summary>
    Public Shared Function SetTempFolder(ByVal item As String) As Boolean
        ' An empty string is treated like Nothing and rejected.
        If item = Nothing Then Return False
        ' Directory.Exists returns False rather than throwing for invalid or inaccessible paths,
        ' so the current folder stays as it is.
        If Not System.IO.Directory.Exists(item) Then Return False
        ' The folder is stored in a Shared field, so it applies to every cube in the process.
        _tempFolder = item
        _explicitTempFolder = True
        Return True
    End Function

    ''' <summary>
    ''' Resets the temp folder to the default one.
    ''' </summary>
    Public Shared Sub ResetTempFolder()
        _tempFolder = Nothing
    End Sub

#End Region

End Class
