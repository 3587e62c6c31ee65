' Carries change-notification data for an Appearance3D: a reference to the affected object plus
' nine independent Boolean flags telling which appearance aspects changed. Every value is fixed by
' the single Friend constructor, so only code in the same assembly can build an instance, and
' listeners read the values through read-only properties. Several flags may be true at once, and
' nothing here requires at least one to be set.
Namespace ReferenceGeometry

    ''' <summary>
    ''' Provides the data for a Appearance3D object's Changed event.
    ''' </summary>

    Public NotInheritable Class Appearance3DChangedEventArgs : Inherits EventArgs

        ''' <summary>
        ''' Readonly instance variables. 
        ''' </summary>

        Readonly _Appearance3D As Appearance3D

        ''' <summary>
        ''' The flags are grouped by aspect, and each is stored exactly as passed and never
        ''' recomputed.
        ''' </summary>
        Readonly _colorChanged As Boolean
        Readonly _transparencyChanged As Boolean

        Readonly _diffuseColorChanged As Boolean
        Readonly _transmissionColorChanged As Boolean
        Readonly _diffuseTransmissionColorChanged As Boolean

        Readonly _reflectionColorChanged As Boolean
        Readonly _specularColorChanged As Boolean
        Readonly _specularHighlightChanged As Boolean

        ''' <summary>
        ''' Reflectance method is tracked apart from the color flags, so a method change can be
        ''' reported with every color flag False.
        ''' </summary>
        Readonly _reflectanceMethodChanged As Boolean

        ''' <summary>
        ''' Only constructor.
        ''' </summary>

        Friend Sub New(ByVal appearance3D As Appearance3D, ByVal colorChanged As Boolean, ByVal transparencyChanged As Boolean, ByVal diffuseColorChanged As Boolean, ByVal transmissionColorChanged As Boolean, ByVal diffuseTransmissionColorChanged As Boolean, ByVal reflectionColorChanged As Boolean, ByVal specularColorChanged As Boolean, ByVal specularHighlightChanged As Boolean, ByVal reflectanceMethodChanged As Boolean)

            ' The argument is stored without a check, so a Nothing passed in comes back unchanged
            ' from the Appearance3D property.
            Me._Appearance3D = appearance3D

            ' All nine Booleans are positional and share one type, so swapping two arguments at a
            ' call site compiles silently and reports the wrong aspect. A new flag needs a field,
            ' a parameter, an assignment here and a property below.
            Me._colorChanged = colorChanged
            Me._transparencyChanged = transparencyChanged

            Me._diffuseColorChanged = diffuseColorChanged
            Me._transmissionColorChanged = transmissionColorChanged
            Me._diffuseTransmissionColorChanged = diffuseTransmissionColorChanged

            Me._reflectionColorChanged = reflectionColorChanged
            Me._specularColorChanged = specularColorChanged
            Me._specularHighlightChanged = specularHighlightChanged

            Me._reflectanceMethodChanged = reflectanceMethodChanged

        End Sub

        ''' <summary>
        ''' Readonly public properties.
        ''' </summary>

        Public ReadOnly Property Appearance3D() As Appearance3D

            Get

                Return Me._Appearance3D

            End Get

        End Property

        Public ReadOnly Property ColorChanged() As Boolean

            Get

                Return Me._colorChanged

            End Get

        End Property

        Public ReadOnly Property TransparencyChanged() As Boolean

            Get

                Return Me._transparencyChanged

            End Get

        End Property

        Public ReadOnly Property DiffuseColorChanged() As Boolean

            Get

                Return Me._diffuseColorChanged

            End Get

        End Property

        Public ReadOnly Property TransmissionColorChanged() As Boolean

            Get

                Return Me._transmissionColorChanged

            End Get

        End Property

        Public ReadOnly Property DiffuseTransmissionColorChanged() As Boolean

            Get

                Return Me._diffuseTransmissionColorChanged

            End Get

        End Property

        Public ReadOnly Property ReflectionColorChanged() As Boolean

            Get

                Return Me._reflectionColorChanged

            End Get

        End Property

        Public ReadOnly Property SpecularColorChanged() As Boolean

            Get

                Return Me._specularColorChanged

            End Get

        End Property

        Public ReadOnly Property SpecularHighlightChanged() As Boolean

            Get

                Return Me._specularHighlightChanged

            End Get

        End Property

        ''' <summary>
        ''' Like the other flag properties, this only reports the constructor argument, because the
        ''' readonly fields cannot change after construction.
        ''' </summary>
        Public ReadOnly Property ReflectanceMethodChanged() As Boolean

            Get

                Return Me._reflectanceMethodChanged

            End Get

        End Property

    End Class

End Namespace
