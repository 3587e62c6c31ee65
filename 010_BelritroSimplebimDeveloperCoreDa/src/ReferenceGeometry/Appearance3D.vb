' Keeps a keyed set of nine optional appearance parts for 3D geometry in one Appearance3DInfo
' owned by a parent Cube, and exposes each part as a Defines flag plus a property. Setters and
' AssignDataFrom change the info and then report the change through the parent's
' RaiseAppearance3DChanged, but only when a value really differs, with one Boolean per part in a
' fixed order. Write turns the key and every part into a presence flag followed by its value.
' ResolveInfo fills the gaps of another info object. Equality, hashing and ordering look at the
' key alone, and Dispose drops the parent and key and marks the instance.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace ReferenceGeometry

    ''' <summary> 
    ''' Appearance3Ds represent a way to describe a certain appearance of some 3D geometry. The description
    ''' is not done by a direct description of the way to draw e.g. triangles but rather by a generic
    ''' description of appearance properties such as diffuse color, specular hightlights, transparency, etc.
    ''' </summary>
    Public NotInheritable Class Appearance3D
        Inherits Object
        Implements IComparable(Of Appearance3D)
#Region "FIELDS"

        ''' <summary>
        ''' Cube that receives every change event; setters and AssignDataFrom call it, so it must be
        ''' set whenever a value actually changes.
        ''' </summary>
        Private _parent As Cube
        ''' <summary>
        ''' Identity of the appearance within its cube; Equals, GetHashCode and CompareTo use
        ''' nothing else.
        ''' </summary>
        Private _key As String
        ''' <summary>
        ''' Holds all nine part values and their Defines state; every property reads and writes
        ''' through it.
        ''' </summary>
        Private _internalAppearance As Appearance3DInfo

#End Region

#Region "CONSTRUCTOR"

        ''' <summary>
        ''' Internal constructor called by Cube.
        ''' </summary>
        Friend Sub New(parent As Cube, key As String)
            ' Both Nothing and an empty string are rejected, so every instance built here carries
            ' a usable key for equality and serialization.
            If String.IsNullOrEmpty(key) Then
                Throw New NullReferenceException($"
            Key most not be empty. Use the default constructor for
            creating anonymous appearances.
            ")
            End If

            ' Parent and key are kept as given; the parent is not checked here, but a setter that
            ' changes a value calls into it later.
            Me._parent = parent
            Me._key = key
            ' Starts with all nine parts passed as Nothing, the empty state that the other
            ' constructors then fill in part by part.
            Me._internalAppearance = New Appearance3DInfo( _
                Nothing, _
                Nothing, _
                Nothing, _
                Nothing, _
                Nothing, _
                Nothing, _
                Nothing, _
                Nothing, _
                Nothing)

        End Sub

        ' The constructors below were written for part 010 from the Add overloads of the appearance
        ' collections: each starts empty and sets the parts it is given on the internal info
        ' directly (no change event for an appearance that is still being built).

        Friend Sub New(parent As Cube, key As String, info As Appearance3DInfo)
            ' Chains to the key-checking constructor first, so the key rule still holds, then uses
            ' the passed info in place of the empty one.
            Me.New(parent, key)
            Me._internalAppearance = info
        End Sub

        ''' <summary>
        ''' Sets only the color on the fresh empty info, leaving the other eight parts as the base
        ''' constructor made them.
        ''' </summary>
        Friend Sub New(parent As Cube, key As String, color As Color)
            Me.New(parent, key)
            Me._internalAppearance.Color = color
        End Sub

        ''' <summary>
        ''' Color.FromArgb with three arguments gives alpha 255, and any component outside 0 to 255
        ''' makes it throw an ArgumentException before the appearance exists.
        ''' </summary>
        Friend Sub New(parent As Cube, key As String, red As Integer, green As Integer, blue As Integer)
            Me.New(parent, key, System.Drawing.Color.FromArgb(red, green, blue))
        End Sub

        ''' <summary>
        ''' Only the transparency is set; color and the other parts stay as the base constructor
        ''' made them.
        ''' </summary>
        Friend Sub New(parent As Cube, key As String, transparency As Transparency)
            Me.New(parent, key)
            Me._internalAppearance.Transparency = transparency
        End Sub

        ''' <summary>
        ''' Chains through the color constructor, so the color is set first and the transparency is
        ''' then put on the same info.
        ''' </summary>
        Friend Sub New(parent As Cube, key As String, color As Color, transparency As Transparency)
            Me.New(parent, key, color)
            Me._internalAppearance.Transparency = transparency
        End Sub

        ''' <summary>
        ''' Wraps the transparency type in a new Transparency and reuses the color-and-transparency
        ''' constructor.
        ''' </summary>
        Friend Sub New(parent As Cube, key As String, color As Color, transparencyType As TransparencyType)
            Me.New(parent, key, color, New Transparency(transparencyType))
        End Sub

        ''' <summary>
        ''' Combines the three-integer color conversion with an explicit transparency; the same 0 to
        ''' 255 range applies to red, green and blue.
        ''' </summary>
        Friend Sub New(parent As Cube, key As String, red As Integer, green As Integer, blue As Integer, transparency As Transparency)
            Me.New(parent, key, System.Drawing.Color.FromArgb(red, green, blue), transparency)
        End Sub

#End Region

#Region "METHODS"

        ''' <summary>
        ''' Writes the appearance to a StreamSectionWriter.
        ''' </summary>
        Friend Sub Write( _
            writer As StreamSectionWriter)

            'Key
            writer.WriteString(Me.Key)

            'Parts
            Dim factorOrColor As ColorOrFactor
            ' Scratch locals that receive a part value so its own write method can be called on
            ' it.
            Dim highlight As ExponentOrRoughness

            'Color
            If Me.DefinesColor Then
                ' Each part is stored as a Boolean presence flag followed by the value only when
                ' present. An appearance that defines only a color writes the key, True, the
                ' color, then eight False flags, and a reader must follow this exact order.
                writer.Write(True)
                writer.Write(Me.Color)
            Else
                ' A False flag with no value after it is how an undefined part is recorded, so
                ' undefined parts cost one flag each.
                writer.Write(False)
            End If

            'Transparency
            If Me.DefinesTransparency Then
                writer.Write(True)
                ' Only the Value of the Transparency is written, not the Transparency object
                ' itself.
                writer.Write(Me.Transparency.Value)
            Else
                writer.Write(False)
            End If

            'DiffuseColor
            If Me.DefinesDiffuseColor Then
                writer.Write(True)
                factorOrColor = Me.DiffuseColor
                ' A ColorOrFactor writes its own content after the flag; this method does not fix
                ' the layout of that content.
                factorOrColor.Write(writer)
            Else
                writer.Write(False)
            End If

            'TransmissionColor
            If Me.DefinesTransmissionColor Then
                writer.Write(True)
                factorOrColor = Me.TransmissionColor
                factorOrColor.Write(writer)
            Else
                writer.Write(False)
            End If

            'DiffuseTransmissionColor
            If Me.DefinesDiffuseTransmissionColor Then
                writer.Write(True)
                factorOrColor = Me.DiffuseTransmissionColor
                factorOrColor.Write(writer)
            Else
                writer.Write(False)
            End If

            'ReflectionColor
            If Me.DefinesReflectionColor Then
                writer.Write(True)
                factorOrColor = Me.ReflectionColor
                factorOrColor.Write(writer)
            Else
                writer.Write(False)
            End If

            'SpecularColor
            If Me.DefinesSpecularColor Then
                writer.Write(True)
                factorOrColor = Me.SpecularColor
                factorOrColor.Write(writer)
            Else
                writer.Write(False)
            End If

            'SpecularHighlight
            If Me.DefinesSpecularHighlight Then
                writer.Write(True)
                highlight = Me.SpecularHighlight
                ' The highlight uses its own WriteStreamItemValue instead of a Write method, and
                ' that call decides its layout.
                highlight.WriteStreamItemValue(writer)
            Else
                writer.Write(False)
            End If

            'ReflectanceMethod
            If Me.DefinesReflectanceMethod Then
                writer.Write(True)
                ' The reflectance method is stored as one byte, so any value of the enum must fit
                ' in 0 to 255 or CByte throws an OverflowException.
                writer.Write(CByte(Me.ReflectanceMethod))
            Else
                writer.Write(False)
            End If

        End Sub

#End Region

#Region "PROPERTIES"

        ''' <summary>
        ''' Returns a unique key describing this appearance within this cube.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                ' Becomes Nothing after Dispose.
                Return Me._key
            End Get
        End Property

        ''' <summary>
        ''' Hands callers inside the assembly the live info object that the properties read and
        ''' write. A change made through it directly raises no change event.
        ''' </summary>
        Friend ReadOnly Property InternalAppearance As Appearance3DInfo
            Get
                Return Me._internalAppearance
            End Get
        End Property

        ''' <summary>
        ''' Resolves the values defined by this Appearance3D and puts them to the passed info object.
        ''' </summary>
        Public Sub ResolveInfo(ByRef info As Appearance3DInfo)

            'Color
            If Not info.DefinesColor Then info.Color = Me.Color

            'Transparency
            If Not info.DefinesTransparency Then info.Transparency = Me.Transparency

            'DiffuseColor
            If Not info.DefinesDiffuseColor Then info.DiffuseColor = Me.DiffuseColor

            'TransmissionColor
            If Not info.DefinesTransmissionColor Then info.TransmissionColor = Me.TransmissionColor

            'DiffuseTransmissionColor
            If Not info.DefinesDiffuseTransmissionColor Then info.DiffuseTransmissionColor = Me.DiffuseTransmissionColor

            'ReflectionColor
            If Not info.DefinesReflectionColor Then info.ReflectionColor = Me.ReflectionColor

            'SpecularColor
            If Not info.DefinesSpecularColor Then info.SpecularColor = Me.SpecularColor

            'SpecularHighlight
            If Not info.DefinesSpecularHighlight Then info.SpecularHighlight = Me.SpecularHighlight

            'ReflectanceMethod
            If Not info.DefinesReflectanceMethod Then info.ReflectanceMethod = Me.ReflectanceMethod

        End Sub

        'Color handling

        ''' <summary>
        ''' Returns true, if the color is defined by this Appearance3D.
        ''' </summary>
        Public ReadOnly Property DefinesColor As Boolean
            Get
                ' Reports the info's own Defines state, which can differ from whether the matching
                ' getter returns a meaningful value.
                Return Me.InternalAppearance.DefinesColor
            End Get
        End Property

        ''' <summary>
        ''' Gets/Sets the color of the geometric object.
        ''' </summary>
        Public Property Color As System.Drawing.Color
            Get
                ' Returns whatever the info holds, even when DefinesColor is False, so check
                ' DefinesColor first when the difference matters.
                Return Me.InternalAppearance.Color
            End Get
            Set(Value As System.Drawing.Color)
                ' Setting a value equal to the current one returns early and raises no event.
                If Me.InternalAppearance.Color.Equals(Value) Then Return
                Me.InternalAppearance.Color = Value
                ' The first flag of the event args is the color. The nine flags follow the order
                ' color, transparency, diffuse, transmission, diffuse transmission, reflection,
                ' specular, highlight, reflectance method.
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        True, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False))
            End Set
        End Property

        ''' <summary>
        ''' Sets the color of the geometric object.
        ''' </summary>
        Public Sub SetColor(red As Integer, green As Integer, blue As Integer)
            ' Goes through the Color property, so the equality check and change event apply, and
            ' out-of-range components throw in FromArgb first.
            Me.Color = System.Drawing.Color.FromArgb(red, green, blue)
        End Sub

        'Transparency handling

        ''' <summary>
        ''' Returns true, if the transparency is defined by this Appearance3D.
        ''' </summary>
        Public ReadOnly Property DefinesTransparency As Boolean
            Get
                ' Comes from the info, as for every other Defines property.
                Return Me.InternalAppearance.DefinesTransparency
            End Get
        End Property

        ''' <summary>
        ''' Gets/Sets the Transparency.
        ''' </summary>
        Public Property Transparency As Transparency
            Get
                ' Returns the info's transparency whether or not it is defined.
                Return Me.InternalAppearance.Transparency
            End Get
            Set(Value As Transparency)
                ' Assumes the info's current transparency can be compared with Equals; an
                ' unchanged value raises no event.
                If Me.InternalAppearance.Transparency.Equals(Value) Then Return
                Me.InternalAppearance.Transparency = Value
                ' Only the second flag, transparency, is True in this event.
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        False, _
                        True, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False))
            End Set
        End Property

        'Diffuse Color handling

        ''' <summary>
        ''' Returns true, if the diffuse color is defined by this Appearance3D.
        ''' </summary>
        Public ReadOnly Property DefinesDiffuseColor As Boolean
            Get
                ' Shows whether the diffuse color is set on the info.
                Return Me.InternalAppearance.DefinesDiffuseColor
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the diffuse color on the info; the setter marks the third flag.
        ''' </summary>
        Public Property DiffuseColor As ColorOrFactor
            Get
                Return Me.InternalAppearance.DiffuseColor
            End Get
            Set(Value As ColorOrFactor)
                ' Equal values return early so listeners are not told of a change that did not
                ' happen.
                If Me.InternalAppearance.DiffuseColor.Equals(Value) Then Return
                Me.InternalAppearance.DiffuseColor = Value
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        False, _
                        False, _
                        True, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False))
            End Set
        End Property

        'TransmissionColor handling

        ''' <summary>
        ''' Returns true, if the transmission color is defined by this Appearance3D.
        ''' </summary>
        Public ReadOnly Property DefinesTransmissionColor As Boolean
            Get
                ' Shows whether the transmission color is set on the info.
                Return Me.InternalAppearance.DefinesTransmissionColor
            End Get
        End Property

        ''' <summary>
        ''' The setter marks the fourth flag, transmission color.
        ''' </summary>
        Public Property TransmissionColor As ColorOrFactor
            Get
                Return Me.InternalAppearance.TransmissionColor
            End Get
            Set(Value As ColorOrFactor)

                ' Same early return on equal values as the other setters.
                If Me.InternalAppearance.TransmissionColor.Equals(Value) Then Return
                Me.InternalAppearance.TransmissionColor = Value
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        False, _
                        False, _
                        False, _
                        True, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False))

            End Set
        End Property

        'DiffuseTransmissionColor handling

        ''' <summary>
        ''' Returns true, if the diffuse transmission color is defined by this Appearance3D.
        ''' </summary>
        Public ReadOnly Property DefinesDiffuseTransmissionColor As Boolean
            Get
                ' Shows whether the diffuse transmission color is set on the info.
                Return Me.InternalAppearance.DefinesDiffuseTransmissionColor
            End Get
        End Property

        ''' <summary>
        ''' The setter marks the fifth flag, diffuse transmission color.
        ''' </summary>
        Public Property DiffuseTransmissionColor As ColorOrFactor
            Get
                Return Me.InternalAppearance.DiffuseTransmissionColor
            End Get
            Set(Value As ColorOrFactor)
                ' No event is raised when the value is unchanged.
                If Me.InternalAppearance.DiffuseTransmissionColor.Equals(Value) Then Return
                Me.InternalAppearance.DiffuseTransmissionColor = Value
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        False, _
                        False, _
                        False, _
                        False, _
                        True, _
                        False, _
                        False, _
                        False, _
                        False))
            End Set
        End Property

        'ReflectionColor handling

        ''' <summary>
        ''' Returns true, if the reflection color is defined by this Appearance3D.
        ''' </summary>
        Public ReadOnly Property DefinesReflectionColor As Boolean
            Get
                ' Shows whether the reflection color is set on the info.
                Return Me.InternalAppearance.DefinesReflectionColor
            End Get
        End Property

        ''' <summary>
        ''' The setter marks the sixth flag, reflection color.
        ''' </summary>
        Public Property ReflectionColor As ColorOrFactor
            Get
                Return Me.InternalAppearance.ReflectionColor
            End Get
            Set(Value As ColorOrFactor)
                ' Unchanged values end the setter here.
                If Me.InternalAppearance.ReflectionColor.Equals(Value) Then Return
                Me.InternalAppearance.ReflectionColor = Value
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        True, _
                        False, _
                        False, _
                        False))
            End Set
        End Property

        'SpecularColor handling

        ''' <summary>
        ''' Returns true, if the specular color is defined by this Appearance3D.
        ''' </summary>
        Public ReadOnly Property DefinesSpecularColor As Boolean
            Get
                ' Shows whether the specular color is set on the info.
                Return Me.InternalAppearance.DefinesSpecularColor
            End Get
        End Property

        ''' <summary>
        ''' The setter marks the seventh flag, specular color.
        ''' </summary>
        Public Property SpecularColor As ColorOrFactor
            Get
                Return Me.InternalAppearance.SpecularColor
            End Get
            Set(Value As ColorOrFactor)
                ' Unchanged values end the setter here.
                If Me.InternalAppearance.SpecularColor.Equals(Value) Then Return
                Me.InternalAppearance.SpecularColor = Value
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        True, _
                        False, _
                        False))
            End Set
        End Property

        'SpecularHighlight handling

        ''' <summary>
        ''' Returns true, if the specular highlight is defined by this Appearance3D.
        ''' </summary>
        Public ReadOnly Property DefinesSpecularHighlight As Boolean
            Get
                ' Shows whether the specular highlight is set on the info.
                Return Me.InternalAppearance.DefinesSpecularHighlight
            End Get
        End Property

        ''' <summary>
        ''' Holds an ExponentOrRoughness; the setter marks the eighth flag.
        ''' </summary>
        Public Property SpecularHighlight As ExponentOrRoughness
            Get
                Return Me.InternalAppearance.SpecularHighlight
            End Get
            Set(Value As ExponentOrRoughness)
                ' Unchanged values end the setter here.
                If Me.InternalAppearance.SpecularHighlight.Equals(Value) Then Return
                Me.InternalAppearance.SpecularHighlight = Value
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        True, _
                        False))
            End Set
        End Property

        'ReflectanceMethod handling

        ''' <summary>
        ''' Returns true, if the ReflectanceMethod is defined by this Appearance3D.
        ''' </summary>
        Public ReadOnly Property DefinesReflectanceMethod As Boolean
            Get
                ' Shows whether the reflectance method is set on the info.
                Return Me.InternalAppearance.DefinesReflectanceMethod
            End Get
        End Property

        ''' <summary>
        ''' The setter marks the ninth and last flag; Write stores this value as a byte.
        ''' </summary>
        Public Property ReflectanceMethod As ReflectanceMethod
            Get
                Return Me.InternalAppearance.ReflectanceMethod
            End Get
            Set(Value As ReflectanceMethod)
                ' Equals on an enum compares the underlying values, so only a real change gets
                ' past this line.
                If Me.InternalAppearance.ReflectanceMethod.Equals(Value) Then Return
                Me.InternalAppearance.ReflectanceMethod = Value
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        False, _
                        True))
            End Set
        End Property

#End Region

#Region "OVERRIDES"

        ''' <summary>
        ''' Copies all nine parts from another appearance but keeps this key and parent. Changed
        ''' parts are collected and reported in one event instead of one event per part. The other
        ''' appearance must not be Nothing.
        ''' </summary>
        Friend Sub AssignDataFrom(other As Appearance3D)

            ' Only these two locals have an explicit False, but in VB every local Boolean starts
            ' as False anyway, so all nine begin unset.
            Dim colorChanged As Boolean = False
            Dim transparencyChanged As Boolean = False
            Dim diffuseColorChanged As Boolean
            Dim transmissionColorChanged As Boolean
            Dim diffuseTransmissionColorChanged As Boolean
            Dim reflectionColorChanged As Boolean
            Dim specularColorChanged As Boolean
            Dim specularHighlightChanged As Boolean
            Dim reflectanceMethodChanged As Boolean

            'Color
            If Not Me.InternalAppearance.ColorEquals(other.Color) Then
                ' Each part is compared with the info's own equality helper before copying, so an
                ' unchanged part neither gets reassigned nor sets its flag.
                Me.InternalAppearance.Color = other.Color
                colorChanged = True
            End If

            'Transparency
            If Not Me.InternalAppearance.TransparencyEquals(other.Transparency) Then
                Me.InternalAppearance.Transparency = other.Transparency
                transparencyChanged = True
            End If

            'DiffuseColor
            If Not Me.InternalAppearance.DiffuseColorEquals(other.DiffuseColor) Then
                Me.InternalAppearance.DiffuseColor = other.DiffuseColor
                diffuseColorChanged = True
            End If

            'TransmissionColor
            If Not Me.InternalAppearance.TransmissionColorEquals(other.TransmissionColor) Then
                Me.InternalAppearance.TransmissionColor = other.TransmissionColor
                transmissionColorChanged = True
            End If

            'DiffuseTransmissionColor
            If Not Me.InternalAppearance.DiffuseTransmissionColorEquals(other.DiffuseTransmissionColor) Then
                Me.InternalAppearance.DiffuseTransmissionColor = other.DiffuseTransmissionColor
                diffuseTransmissionColorChanged = True
            End If

            'ReflectionColor
            If Not Me.InternalAppearance.ReflectionColorEquals(other.ReflectionColor) Then
                Me.InternalAppearance.ReflectionColor = other.ReflectionColor
                reflectionColorChanged = True
            End If

            'SpecularColor
            If Not Me.InternalAppearance.SpecularColorEquals(other.SpecularColor) Then
                Me.InternalAppearance.SpecularColor = other.SpecularColor
                specularColorChanged = True
            End If

            'SpecularHighlight
            If Not Me.InternalAppearance.SpecularHighlightEquals(other.SpecularHighlight) Then
                Me.InternalAppearance.SpecularHighlight = other.SpecularHighlight
                specularHighlightChanged = True
            End If

            'ReflectanceMethod
            If Not Me.InternalAppearance.ReflectanceMethodEquals(other.ReflectanceMethod) Then
                Me.InternalAppearance.ReflectanceMethod = other.ReflectanceMethod
                reflectanceMethodChanged = True
            End If

            ' If no part differs, no event is raised at all. If only color and reflection differ,
            ' one event carries True in the first and sixth positions.
            If colorChanged OrElse transparencyChanged OrElse diffuseColorChanged OrElse _
                transmissionColorChanged OrElse diffuseTransmissionColorChanged OrElse _
                reflectionColorChanged OrElse specularColorChanged OrElse _
                specularHighlightChanged OrElse reflectanceMethodChanged Then

                ' Passes the collected flags in the same order the single-part setters use.
                Me._parent.RaiseAppearance3DChanged( _
                    New Appearance3DChangedEventArgs( _
                        Me, _
                        colorChanged, _
                        transparencyChanged, _
                        diffuseColorChanged, _
                        transmissionColorChanged, _
                        diffuseTransmissionColorChanged, _
                        reflectionColorChanged, _
                        specularColorChanged, _
                        specularHighlightChanged, _
                        reflectanceMethodChanged))
            End If

        End Sub

        ''' <summary>
        ''' Hashes the key only, which keeps it consistent with Equals. After Dispose the key is
        ''' Nothing, so this must not be called on a disposed instance.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me._key.GetHashCode
        End Function

        ''' <summary>
        ''' Two appearances with the same key count as equal even when their parts differ. The key
        ''' comparison is ordinal and case-sensitive.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False
            If TypeOf obj Is Appearance3D Then
                Return Me._key.Equals(DirectCast(obj, Appearance3D)._key)
            End If
            Return False
        End Function

#End Region

#Region "INTERFACE_IMPLEMENTATIONS"

        ''' <summary>
        ''' Orders by key with String.CompareTo, which compares by the current culture. The other
        ''' appearance must not be Nothing and neither key may be Nothing.
        ''' </summary>
        Public Function CompareTo(other As Appearance3D) As Integer Implements IComparable(Of Appearance3D).CompareTo
            Return Me._key.CompareTo(other._key)
        End Function

#End Region

#Region "DISPOSABLE"

        ''' <summary>
        ''' Clears the parent and key and raises the flag. The internal info is left in place, so
        ''' getters still work, but key-based members and changing setters need the cleared fields.
        ''' </summary>
        Friend Sub Dispose()

            Me._parent = Nothing
            Me._key = Nothing
            Me._disposed = True

        End Sub

        ''' <summary>
        ''' Set once by Dispose and never cleared.
        ''' </summary>
        Private _disposed As Boolean

        ''' <summary>
        ''' Returns true, if this instance has been disposed.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me._disposed
            End Get
        End Property

        ''' <summary>
        ''' Throws ObjectDisposedException naming the full type name once Dispose has run.
        ''' </summary>
        Private Sub CheckDispose()
            If Me.IsDisposed Then Throw New System.ObjectDisposedException(Me.GetType.FullName)
        End Sub

#End Region

    End Class

End Namespace
