' Holds one named 2D drawing style (colour, line weight and line pattern) that belongs to a Cube
' and tells that cube whenever a value really changes. Each attribute is kept in an
' Appearance2DInfo that also records whether the attribute is defined. Setters and SetValueTo
' write into that info and call the parent's RaiseAppearance2DChanged, while CopyAttributes and
' ResolveInfo flow values the other way, into a caller's info. Serialize writes the defined
' attributes to a stream section. Identity, hashing and ordering all rest on the key alone.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace ReferenceGeometry

    Public Class Appearance2D
        Implements IComparable(Of Appearance2D)

        ''' <summary>
        ''' The cube that receives change notifications; it is cleared by Dispose.
        ''' </summary>
        Private parent As Cube
        Private keyValue As String
        ''' <summary>
        ''' Single store for the attribute values and their Defines flags; every getter reads
        ''' straight from it.
        ''' </summary>
        Private info As Appearance2DInfo
        Private disposed As Boolean

        Friend Sub New(parent As Cube, key As String)
            ' The key is the object's identity for Equals, GetHashCode and CompareTo, so Nothing
            ' or an empty string is refused here.
            If String.IsNullOrEmpty(key) Then
                Throw New NullReferenceException("Parameter 'key' must not be empty.")
            End If

            Me.parent = parent
            Me.keyValue = key
            Me.info = New Appearance2DInfo(Nothing, Nothing, Nothing)

        End Sub

        ''' <summary>
        ''' An appearance holding the given info (written for part 010 from Appearance2DCollection.Add).
        ''' </summary>
        Friend Sub New(parent As Cube, key As String, info As Appearance2DInfo)
            Me.New(parent, key)
            Me.info = info
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return Me.keyValue
            End Get
        End Property

        ''' <summary>
        ''' Fills every attribute the caller's info does not define with this appearance's current
        ''' value, whether or not this appearance defines it. ByRef lets the filled values reach the
        ''' caller's variable.
        ''' </summary>
        Friend Sub CopyAttributes(ByRef a As Appearance2DInfo)
            If (Not a.DefinesColor) Then
                a.Color = Me.Color
            End If
            If (Not a.DefinesLineWeight) Then
                a.LineWeight = Me.LineWeight
            End If
            If (Not a.DefinesLinePattern) Then
                a.LinePattern = Me.LinePattern
            End If
        End Sub

        ''' <summary>
        ''' Copies all three values from a into this appearance. Unlike the property setters, it
        ''' raises at most one event, whose flags name exactly the attributes that changed.
        ''' </summary>
        Friend Sub SetValueTo(ByVal a As Appearance2D)
            Dim colorChanged As Boolean = False
            Dim lineWeightChanged As Boolean = False
            Dim linePatternChanged As Boolean = False
            If Not Me.info.ColorEquals(a.Color) Then
                Me.info.Color = a.Color
                colorChanged = True
            End If
            If Not Me.info.LineWeightEquals(a.LineWeight) Then
                Me.info.LineWeight = a.LineWeight
                lineWeightChanged = True
            End If
            If Not Me.info.LinePatternEquals(a.LinePattern) Then
                Me.info.LinePattern = a.LinePattern
                linePatternChanged = True
            End If
            ' When nothing differs, no event is raised, so listeners are not disturbed by no-op
            ' copies.
            If colorChanged OrElse lineWeightChanged OrElse linePatternChanged Then
                Me.parent.RaiseAppearance2DChanged(New Appearance2DChangedEventArgs(Me, colorChanged, lineWeightChanged, linePatternChanged))
            End If
        End Sub

        Public ReadOnly Property DefinesColor As Boolean

            Get
                Return Me.info.DefinesColor
            End Get

        End Property

        Public Property Color As Color
            Get
                Return Me.info.Color
            End Get

            Set(value As Color)
                ' The comparison uses System.Drawing.Color.Equals, which also compares
                ' named-colour state. Setting Color.FromArgb(255, 0, 0) over Color.Red therefore
                ' counts as a change and raises the event.
                If Not Me.Color.Equals(value) Then
                    Me.info.Color = value
                    Me.parent.RaiseAppearance2DChanged(New Appearance2DChangedEventArgs(Me, True, False, False))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Alpha is always 255 here. A component outside 0 to 255 makes Color.FromArgb throw an
        ''' ArgumentException before anything is stored.
        ''' </summary>
        Public Sub SetColor(red As Integer, green As Integer, blue As Integer)
            Me.Color = Color.FromArgb(red, green, blue)
        End Sub

        Public ReadOnly Property DefinesLineWeight As Boolean

            Get
                Return Me.info.DefinesLineWeight
            End Get

        End Property

        Public Property LineWeight As Integer

            Get
                Return Me.info.LineWeight
            End Get

            Set(value As Integer)
                ' An event is raised only when the new weight differs. Assigning the same value,
                ' for example 2 over 2, is silent.
                Dim oldValue = Me.info.LineWeight
                If Not oldValue.Equals(value) Then
                    Me.info.LineWeight = value
                    Me.parent.RaiseAppearance2DChanged(New Appearance2DChangedEventArgs(Me, False, True, False))
                End If
            End Set

        End Property

        Public ReadOnly Property DefinesLinePattern As Boolean

            Get
                Return Me.info.DefinesLinePattern
            End Get

        End Property

        Public Property LinePattern As Line2DPattern
            Get
                Return Me.info.LinePattern
            End Get

            Set(value As Line2DPattern)
                ' An event fires only for a real pattern change, and its flags mark only the
                ' pattern.
                If Not Me.info.LinePattern.Equals(value) Then
                    Me.info.LinePattern = value
                    Me.parent.RaiseAppearance2DChanged(New Appearance2DChangedEventArgs(Me, False, False, True))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Resolves the values defined by this Appearance2D and puts them to the passed info object
        ''' where the info does not define them yet (as Appearance3D.ResolveInfo does for 3D).
        ''' </summary>
        Public Sub ResolveInfo(ByRef info As Appearance2DInfo)
            ' Unlike CopyAttributes, a value is passed on only when this appearance itself defines
            ' it. An undefined attribute here leaves the info's gap open for another source to
            ' fill.
            If Not info.DefinesColor AndAlso Me.DefinesColor Then info.Color = Me.Color
            If Not info.DefinesLineWeight AndAlso Me.DefinesLineWeight Then info.LineWeight = Me.LineWeight
            If Not info.DefinesLinePattern AndAlso Me.DefinesLinePattern Then info.LinePattern = Me.LinePattern
        End Sub

        ''' <summary>
        ''' The layout is the key, then for each of colour, weight and pattern a boolean flag
        ''' followed by the value only when the flag is True. With only the weight defined, the
        ''' output is key, False, True, the Int32 weight, False.
        ''' </summary>
        Friend Sub Serialize(a As StreamSectionWriter)
            a.WriteString(Me.Key)
            If Me.DefinesColor Then
                a.WriteBoolean(True)
                a.WriteColor(Me.Color)
            Else
                a.WriteBoolean(False)
            End If
            If Me.DefinesLineWeight Then
                a.WriteBoolean(True)
                a.WriteInt32(Me.LineWeight)
            Else
                a.WriteBoolean(False)
            End If
            If Me.DefinesLinePattern Then
                a.WriteBoolean(True)
                Me.LinePattern.Serialize(a)
            Else
                a.WriteBoolean(False)
            End If
        End Sub

        ''' <summary>
        ''' Uses the key's hash, matching Equals, so two appearances with the same key share a hash
        ''' bucket.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.keyValue.GetHashCode
        End Function

        ''' <summary>
        ''' Two appearances with equal keys are Equal even when their colours, weights or patterns
        ''' differ.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If TypeOf obj Is Appearance2D Then
                Return Me.keyValue.Equals(DirectCast(obj, Appearance2D).keyValue)
            End If
            Return False
        End Function

        Public Function CompareTo(other As Appearance2D) As Integer Implements IComparable(Of Appearance2D).CompareTo
            ' Orders appearances by String.CompareTo on their keys, which is a culture-sensitive
            ' comparison.
            Return Me.keyValue.CompareTo(other.keyValue)
        End Function

        ''' <summary>
        ''' Drops the parent and key references and marks the object disposed.
        ''' </summary>
        Friend Sub Dispose()
            Me.parent = Nothing
            Me.keyValue = Nothing
            Me.disposed = True
        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.disposed
            End Get
        End Property

        ''' <summary>
        ''' Throws ObjectDisposedException carrying the runtime type's full name once Dispose has
        ''' run.
        ''' </summary>
        Private Sub CheckDisposed()
            If (Me.IsDisposed) Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

    End Class

End Namespace
