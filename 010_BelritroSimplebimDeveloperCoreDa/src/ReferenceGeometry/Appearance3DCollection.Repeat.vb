Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.Drawing

Namespace ReferenceGeometry
    ''' <summary>
    ''' The class represents collection of Appearances.
    ''' </summary>
    Public NotInheritable Class Appearance3DCollection
        Inherits ChainedKeyedCollection(Of String, Appearance3D)

        ''' <summary>
        ''' Owned by one cube. Every appearance created here gets that cube as its parent, and Write
        ''' reads the cube's override and null appearance keys from it.
        ''' </summary>
        Private _Parent As Cube
        Private _IsDisposed As Boolean

        Protected Overrides Function GetKeyForItem(ByVal item As Appearance3D) As String
            Return item.Key
        End Function

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="parent">Parent cube</param>
        Friend Sub New(ByVal parent As Cube)
            _Parent = parent
        End Sub

        Friend Sub Read(ByVal stream As StreamSectionReader)
            Dim count As Integer
            Dim key As String
            Dim hasColor As Boolean
            Dim hasTransparency As Boolean
            Dim red As Byte
            Dim green As Byte
            Dim blue As Byte
            Dim transparencyValue As Double

            ' The format must match Write exactly: the count, then for each entry the key, a
            ' colour flag with three bytes, a transparency flag with a double, and finally the
            ' override and null keys.
            count = stream.ReadInt32()

            For i As Integer = 1 To count
                key = stream.ReadString()

                ' Each entry's fields are read in full before the Contains check. Skipping an
                ' entry still consumes its bytes, so the next entry stays aligned.
                hasColor = stream.ReadBoolean()
                If hasColor Then
                    red = stream.ReadByte()
                    green = stream.ReadByte()
                    blue = stream.ReadByte()
                End If

                hasTransparency = stream.ReadBoolean()
                If hasTransparency Then
                    transparencyValue = stream.ReadDouble()
                End If

                ' Existing appearances are not read again.
                If Contains(key) Then
                    ' An entry already in the collection keeps its current values. Loading never
                    ' overwrites it, unlike Add, which would update it.
                    Continue For
                End If

                ' The two flags pick the Add overload, so a loaded entry defines only the parts
                ' that were saved. The red, green and blue values from an earlier entry are never
                ' used when hasColor is False.
                If hasColor And hasTransparency Then
                    Add(key, red, green, blue, New Transparency(transparencyValue))
                ElseIf hasColor Then
                    Add(key, red, green, blue)
                ElseIf hasTransparency Then
                    Add(key, New Transparency(transparencyValue))
                Else
                    Add(key)
                End If
            Next

            ' Keys of the override and null appearances.
            stream.ReadString()
            ' Both keys are consumed only to keep the stream aligned. The override and null
            ' appearances come from the parent cube, not from here.
            stream.ReadString()

        End Sub

        Friend Sub Write(ByVal stream As StreamSectionWriter, ByVal collectionModels As ModelCollection)
            Dim singleElementAppearanceCollection As New List(Of Appearance3D)

            If collectionModels Is Nothing Then
                ' With no model filter, every entry is written in collection order.
                For Each appearance3D As Appearance3D In Me
                    singleElementAppearanceCollection.Add(appearance3D)
                Next
            Else
                ' Collect only the appearances used by the given models.
                For Each appearance3D As Appearance3D In Me
                    For Each model As Model In collectionModels
                        If model.ContainsAppearance(appearance3D) = True Then
                            singleElementAppearanceCollection.Add(appearance3D)
                            ' Stops at the first model that uses the appearance, so an appearance
                            ' shared by several models is listed once. An empty model collection
                            ' writes a count of zero.
                            Exit For
                        End If
                    Next
                Next
            End If

            ' The count goes first because Read uses it to decide how many entries to read.
            stream.Write(singleElementAppearanceCollection.Count)

            ' And the appearances themselves.
            For Each appearance As Appearance3D In singleElementAppearanceCollection
                appearance.Write(stream)
            Next

            ' These two keys are written even when the filter left those appearances out of the
            ' list.
            stream.Write(_Parent.Appearance3DOverride.Key)
            stream.Write(_Parent.NullAppearance3D.Key)

        End Sub

        ''' <summary>
        ''' Adds the item into collection, or updates the existing item with the same key.
        ''' </summary>
        ''' <exclude/>
        Private Function AddItem(ByVal item As Appearance3D) As Appearance3D
            CheckDisposed()

            ' A duplicate key never adds a second entry. It updates the stored entry from item
            ' instead.
            If Contains(item.Key) = False Then
                MyBase.Add(item)
            Else
                Me(item.Key).Update(item)
            End If

            ' This returns the item that was passed in. When the key already existed, that is not
            ' the instance held by the collection.
            Return item

        End Function

        ''' <summary>
        ''' Creates and adds the new Dmt3DAppearance3D
        ''' </summary>
        ''' <param name="key">Unique 3D Appearance3D name.</param>
        ''' <returns>New instance of Appearance3D</returns>
        Public Function Add(ByVal key As String) As Appearance3D
            Return AddItem(New Appearance3D(_Parent, key))
        End Function

        ''' <summary>
        ''' Creates and adds the new Dmt3DAppearance3D
        ''' </summary>
        ''' <param name="key">Unique 3D Appearance3D name</param>
        ''' <param name="color">Color stores color</param>
        ''' <returns>New instance of Appearance3D</returns>
        Public Function Add(ByVal key As String, ByVal color As Color) As Appearance3D
            Return AddItem(New Appearance3D(_Parent, key, color))
        End Function

        ''' <summary>
        ''' Creates and adds the new Dmt3DAppearance3D
        ''' </summary>
        ''' <param name="key">Unique 3D Appearance3D name</param>
        ''' <param name="red">Red color.</param>
        ''' <param name="green">Green color.</param>
        ''' <param name="blue">Blue color.</param>
        ''' <returns>New instance of Appearance3D</returns>
        Public Function Add(ByVal key As String, ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As Appearance3D
            Return AddItem(New Appearance3D(_Parent, key, red, green, blue))
        End Function

        ''' <summary>
        ''' Creates and adds the new Dmt3DAppearance3D
        ''' </summary>
        ''' <param name="key">Unique 3D Appearance3D name</param>
        ''' <param name="transparency">Object which represents transparency.</param>
        ''' <returns>New instance of Appearance3D</returns>
        Public Function Add(ByVal key As String, ByVal transparency As Transparency) As Appearance3D
            Return AddItem(New Appearance3D(_Parent, key, transparency))
        End Function

        ''' <summary>
        ''' Creates and adds the new Dmt3DAppearance3D
        ''' </summary>
        ''' <param name="key">Unique 3D Appearance3D name.</param>
        ''' <param name="color">Object which represents color.</param>
        ''' <param name="transparency">Object which represents transparency.</param>
        ''' <returns>New instance of Appearance3D</returns>
        Public Function Add(ByVal key As String, ByVal color As Color, ByVal transparency As Transparency) As Appearance3D
            Return AddItem(New Appearance3D(_Parent, key, color, transparency))
        End Function

        ''' <summary>
        ''' Creates and add the new Dmt3DAppearance3D
        ''' </summary>
        ''' <param name="key">Unique 3D Appearance3D name.</param>
        ''' <param name="color">Object which represents color.</param>
        ''' <param name="transparencyType">Object which represents transparency.</param>
        ''' <returns>New instance of Appearance3D</returns>
        Public Function Add(ByVal key As String, ByVal color As Color, ByVal transparencyType As TransparencyType) As Appearance3D
            Return AddItem(New Appearance3D(_Parent, key, color, transparencyType))
        End Function

        ''' <summary>
        ''' Creates and adds the new Dmt3DAppearance3D
        ''' </summary>
        ''' <param name="key">Unique 3D Appearance3D name.</param>
        ''' <param name="red">Red color.</param>
        ''' <param name="green">Green color.</param>
        ''' <param name="blue">Blue color.</param>
        ''' <param name="transparency">Object which represents transparency.</param>
        ''' <returns>New instance of Appearance3D</returns>
        Public Function Add(ByVal key As String, ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer, ByVal transparency As Transparency) As Appearance3D
            Return AddItem(New Appearance3D(_Parent, key, red, green, blue, transparency))
        End Function

        ''' <summary>
        ''' Gets the Dmt3DAppearance3D with the specified key.
        ''' </summary>
        ''' <param name="key">Unique 3D Appearance3D name.</param>
        ''' <param name="item">Geometry stores the geometries with the specified key, if it exists.</param>
        ''' <returns>True if the collection contains item Dmt3DAppearance3D with the specified key, False otherwise.</returns>
        Public Overloads Function TryGetItem(ByVal key As String, ByRef item As Appearance3D) As Boolean
            Return MyBase.TryGetItem(key, item)
        End Function

        ''' <summary>
        ''' Gets the appearances by color and transparency or equvalent to them.
        ''' </summary>
        ''' <param name="color">Color object.</param>
        ''' <param name="transparency">Transparency object, wihch stores transparent type and transparency value.</param>
        ''' <param name="value">Matching appearance.</param>
        ''' <returns>True / False.</returns>
        Public Overloads Function TryGetItem(ByVal color As Color, ByVal transparency As Transparency, ByRef value As Appearance3D) As Boolean
            ' Returns the first match in collection order, and value is left unchanged when
            ' nothing matches. Only entries that define both colour and transparency can match.
            ' System.Drawing.Color equality also compares the name, so a named colour does not
            ' equal an ARGB colour with the same components.
            For Each appearance In Me
                If appearance.DefinesColor And
                    appearance.DefinesTransparency AndAlso
                    appearance.Color = color And
                    appearance.Transparency = transparency Then
                    value = appearance
                    Return True
                End If
            Next
            Return False
        End Function

        Public Overloads Function TryGetItem(ByVal color As Color, ByRef value As Appearance3D) As Boolean
            For Each appearance In Me
                ' Only entries without transparency match, so an entry with this colour plus a
                ' transparency is not returned.
                If appearance.DefinesColor And
                    appearance.DefinesTransparency = False AndAlso
                    appearance.Color = color Then
                    value = appearance
                    Return True
                End If
            Next
            Return False
        End Function

        Public Overloads Function TryGetItem(ByVal transparency As Transparency, ByRef value As Appearance3D) As Boolean
            For Each appearance In Me
                ' Only entries that define no colour match.
                If appearance.DefinesColor = False And
                    appearance.DefinesTransparency AndAlso
                    appearance.Transparency = transparency Then
                    value = appearance
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        '''  Disposes all items, removes them from collection and releases the parent.
        ''' </summary>
        Friend Sub Dispose()
            ' Dispose all items
            For Each appearance3D In Me
                ' Items are disposed before Clear, while the collection still holds them.
                appearance3D.Dispose()
            Next

            ' Clear all after dispose to allow rollback operation.
            Clear()

            _Parent = Nothing
            _IsDisposed = True

        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _IsDisposed
            End Get
        End Property

        Private Sub CheckDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

    End Class
End Namespace
