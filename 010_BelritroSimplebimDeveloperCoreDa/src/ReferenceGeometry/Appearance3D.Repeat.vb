' Holds a keyed colour and transparency pair owned by a Cube, tracks whether each has been set,
' and notifies the parent cube when either changes, through the property setters or through a
' merge in Update. Write serialises the same state as the key, then a flag and an optional colour,
' then a flag and an optional double. Identity, hashing and ordering rest on the key alone, so two
' instances with the same key match whatever their appearance. Dispose drops the parent and the
' key. After that, a setter given a new value, hashing or comparing dereferences Nothing.
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.Runtime.CompilerServices

Namespace ReferenceGeometry

''' <summary>
''' Appearance3D class.
''' </summary>
Public NotInheritable Class Appearance3D
    Implements IComparable(Of Appearance3D)


#Region " Constructor "


    ''' <summary>
    ''' Constructor.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal parent As Cube, ByVal key As String)
        MyBase.New()

        ' Assert key.
        If String.IsNullOrEmpty(key) Then
            ' A null or empty key is rejected because hashing, Equals and CompareTo all
            ' dereference it.
            Throw New NullReferenceException("key")
        End If

        ' Memorize reference to parent.
        Me._parent = parent

        ' The parent is assigned before the property assignments below because a setter that
        ' receives a different value notifies it.
        Me._key = key

        ' By default, no color has been set to this material.
        Me.Color = Nothing

        ' By default, no transparency has been set to this material. In this case, the material is considered as being opaque.
        Me.Transparency = New Transparency(TransparencyType.Undefined)

    End Sub ' New


#End Region '" Constructor "


#Region " Write "


    ''' <summary>
    ''' Writes data to stream.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub Write(ByVal writer As StreamSectionWriter)
        ' 07.03.2013
        ' 04.02.2013
        '   Added Transparency.

        ' Write key.
        writer.WriteString(Me.Key)

        ' Write color.
        writer.WriteBoolean(Me.DefinesColor)
        ' Each optional value is preceded by its flag, so a reader must read the boolean first and
        ' read the colour or double only when it is True; this field order fixes the stream
        ' layout.
        If Me.DefinesColor Then
            writer.WriteColor(Me.Color)
        End If

        ' Write transparency.
        writer.WriteBoolean(Me.DefinesTransparency)
        If Me.DefinesTransparency Then
            ' Only the numeric value is stored, and only when DefinesTransparency holds, which
            ' already requires the value's Defined to be True.
            writer.WriteDouble(Me.Transparency.Value)
        End If

    End Sub ' Write


#End Region ' Write


#Region " Key "


    Private _key As String
    Public ReadOnly Property Key As String
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return Me._key
        End Get
    End Property


#End Region ' Key


#Region " Color "


    Private _definesColor As Boolean
    Public ReadOnly Property DefinesColor As Boolean
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return Me._definesColor
        End Get
    End Property

    Private _color As Color
    Public Property Color As System.Drawing.Color
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return Me._color
        End Get
        <MethodImpl(MethodImplOptions.NoInlining)>
        Set(ByVal value As System.Drawing.Color)
            ' Assigning the current value returns without marking the colour as defined or raising
            ' the parent event; this includes Color.Empty on a fresh instance.
            If Me._color.Equals(value) Then
                Exit Property
            End If
            Me._color = value
            Me._definesColor = True
            Me._parent.OnAppearance3DChanged(New Appearance3DChangedEventArgs(Me, True, False))
        End Set
    End Property
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub SetColor(red As Integer, green As Integer, blue As Integer)

        ' Color.FromArgb gives full alpha and throws ArgumentException for any component outside 0
        ' to 255; for example, (255, 128, 0) yields opaque orange and goes through the setter
        ' above.
        Me.Color = Color.FromArgb(red, green, blue)
    End Sub

#End Region '" Color "

#Region " Transparency "

    Private _definesTransparency As Boolean
    Public ReadOnly Property DefinesTransparency As Boolean
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            ' The flag and the value's own Defined must both hold, so an assigned transparency
            ' whose Defined is False is still reported and written as undefined.
            Return Me._definesTransparency AndAlso Me._transparency.Defined
        End Get
    End Property

    Private _transparency As Transparency
    Public Property Transparency As Transparency
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return Me._transparency
        End Get
        <MethodImpl(MethodImplOptions.NoInlining)>
        Set(ByVal value As Transparency)
            ' This is the same no-change guard as in Color; a different value marks the
            ' transparency as set and notifies the parent with only the transparency flag raised.
            If Me._transparency.Equals(value) Then
                Exit Property
            End If
            Me._transparency = value
            Me._definesTransparency = True
            Me._parent.OnAppearance3DChanged(New Appearance3DChangedEventArgs(Me, False, True))
        End Set
    End Property

#End Region ' Transparency


#Region " Update Property "


    ''' <summary>
    ''' Updates current value with value of other.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub Update(ByVal other As Appearance3D)
        ' 10.04.2013

        ' Reset change states.
        Dim hasColorChanged As Boolean = False
        Dim hasTransparencyChanged As Boolean = False

        ' Color.
        If Me.DefinesColor And other.DefinesColor Then
            If Me._color.Equals(other.Color) Then
                ' Do nothing.
            Else
                Me._color = other.Color
                Me._definesColor = True
                hasColorChanged = True
            End If
        ElseIf other.DefinesColor Then
            Me._color = other.Color
            Me._definesColor = True
            hasColorChanged = True
        Else
            ' When other has no colour, this one is cleared and reported as changed even if it had
            ' none before, so this branch always leads to an event.
            Me._color = Nothing
            Me._definesColor = False
            hasColorChanged = True
        End If

        ' Transparency.
        If Me.DefinesTransparency And other.DefinesTransparency Then
            ' Transparencies are compared here with the = operator, while the setter uses Equals.
            If Me._transparency = other.Transparency Then
                ' Do nothing.
            Else
                Me._transparency = other.Transparency
                Me._definesTransparency = True
                hasTransparencyChanged = True
            End If
        ElseIf other.DefinesTransparency Then
            Me._transparency = other.Transparency
            Me._definesTransparency = True
            hasTransparencyChanged = True
        Else
            ' Other's transparency is copied even though it is not defined, and the flag is
            ' cleared, so DefinesTransparency becomes False.
            Me._transparency = other.Transparency
            Me._definesTransparency = False
            hasTransparencyChanged = True
        End If

        If hasColorChanged Or hasTransparencyChanged Then
            ' Invoke changed event.
            Me._parent.OnAppearance3DChanged(New Appearance3DChangedEventArgs(Me, hasColorChanged, hasTransparencyChanged))
        End If

    End Sub ' Update

#End Region ' Update Property


#Region " Hash Code and Equals "


    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overrides Function GetHashCode() As Integer
        ' Hashing and equality use only the key, so appearance changes never move an instance
        ' within a hashed collection.
        Return Me._key.GetHashCode
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Nothing or an object of any other type yields False; the key comparison is ordinal.
        If Not TypeOf (obj) Is Appearance3D Then
            Return False
        Else
            Return Me._key.Equals(DirectCast(obj, Appearance3D)._key)
        End If
    End Function


#End Region ' Hash Code and Equals


#Region " IComparable Members "


    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function CompareTo(ByVal other As Appearance3D) As Integer Implements IComparable(Of Appearance3D).CompareTo
        ' String.CompareTo is culture-sensitive, unlike the ordinal Equals above; an other of
        ' Nothing throws NullReferenceException.
        Return Me._key.CompareTo(other._key)
    End Function


#End Region '" IComparable Members "


#Region " IDisposable "


    ''' <summary>
    ''' Releases the unmanaged resources used by an object and, optionally, 
    ''' releases the managed resources.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub Dispose()

        ' Dereference the parent.
        Me._parent = Nothing

        ' Dereference other objects.
        Me._key = Nothing

        ' Memorize that this object is in disposed state.
        Me._disposed = True

    End Sub ' Dispose

    Private _disposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return Me._disposed
        End Get
    End Property

    ''' <summary>
    ''' This is the owning cube, which receives every change event; it becomes Nothing after
    ''' Dispose.
    ''' </summary>
    Private _parent As Cube

    ''' <summary>
    ''' Asserts that this instance is not disposed.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub _AssertNotDisposed()
        If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
    End Sub ' _AssertNotDisposed


#End Region '" IDisposable "

End Class

End Namespace
