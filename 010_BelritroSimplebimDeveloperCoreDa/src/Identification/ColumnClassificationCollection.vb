Namespace Identification

    ''' <summary>
    ''' Vertegenwoordigt de classificaties van een kubuskolom.
    ''' </summary>
    ''' <remarks>
    ''' <para>De verzameling bevat alle classificaties.</para>
    ''' </remarks>
    Public NotInheritable Class ColumnClassificationCollection
        Implements IEnumerable(Of ClassificationBase)

#Region "Construction"

        ''' <summary>
        ''' The parent must also be a ModelItemBase whose Cube is a Cube and whose Model is a
        ''' DataModel.Model. The lookups and updates cast to those types and fail with
        ''' InvalidCastException otherwise.
        ''' </summary>
        Friend Sub New(parent As DataModel.ColumnBase)
            Me.m_Parent = parent
            ' Direct entries are keyed by the classification's integer key value, as given by
            ' GetKey.
            Me.m_Dictionary = New Dictionary(Of Integer, ClassificationBase)
        End Sub

#End Region

#Region "Fields"

        Private m_Parent As DataModel.ColumnBase

        Private m_Dictionary As Dictionary(Of Integer, ClassificationBase)

        Private m_IsDisposed As Boolean

#End Region

        ''' <summary>
        ''' Wijst een context toe.
        ''' </summary>
        ''' <param name="context">
        ''' De kolom waarin de collectie wordt gevoerd.
        ''' </param>
        Friend Sub Attach(context As DataModel.ColumnBase)
            ' Only the owning column is swapped. Register entries made under the previous column
            ' are not moved. Later adds, removes and lookups use this column's cube and model.
            Me.m_Parent = context
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Geeft aan hoeveel objecten er zijn opgenomen in de collectie.
        ''' </summary>
        ''' <value>De hoeveelheid classificaties</value>
        ''' <returns>De hoeveelheid classificaties</returns>
        Public ReadOnly Property Count As Integer
            Get
                ' Counts direct entries only. Classifications reached through them are not
                ' included.
                ThrowIfDisposed()
                Return m_Dictionary.Count
            End Get
        End Property

        ''' <summary>
        ''' Geeft een value terug.
        ''' </summary>
        ''' <value>De indexsleutel van de gezochte classificatie</value>
        ''' <returns>De gevraagde classificatie, indien gevonden; anders, <c>Nothing</c></returns>
        Public Default ReadOnly Property Item(key As String) As ClassificationBase
            Get
                ThrowIfDisposed()
                Dim val As Integer
                ' The text key is first turned into a key value through the cube-wide register. A
                ' text unknown there gives Nothing instead of an exception, so a caller cannot
                ' tell an unknown key from one this column does not carry.
                If DirectCast(m_Parent, DataModel.ModelItemBase).Cube.Classifications.TryGetKeyValue(key, val) Then
                    Return Item(val)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Geeft een value terug.
        ''' </summary>
        ''' <value>De classificatiesleutel van de gezochte classificatie</value>
        ''' <returns>De gevraagde classificatie, indien gevonden; anders, <c>Nothing</c></returns>
        Public Default ReadOnly Property Item(key As ClassificationKey) As ClassificationBase
            Get
                ' The key value is passed on as it stands. The check for a released collection
                ' happens in the integer indexer.
                Return Item(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Geeft een value terug.
        ''' </summary>
        ''' <param name="classificationKeyValue">De indexsleutel van de gezochte classificatie</param>
        ''' <value>De indexsleutel van de gezochte classificatie</value>
        ''' <returns>De gevraagde classificatie, indien gevonden; anders, <c>Nothing</c></returns>
        Friend Default ReadOnly Property Item(classificationKeyValue As Integer) As ClassificationBase
            Get
                ThrowIfDisposed()
                Dim result As ClassificationBase
                If m_Dictionary.TryGetValue(classificationKeyValue, result) Then
                    Return result
                Else
                    ' With no direct hit, each direct classification is asked through jdQWbZgVZo,
                    ' so a classification reached only through another entry is found too.
                    ' Dictionary order is not defined, so if several entries could answer, which
                    ' one's result is returned is not fixed.
                    For Each entry In Me
                        Dim colClh As ClassificationBase
                        If entry.FindParentByKey(classificationKeyValue, colClh) Then
                            Return colClh
                        End If
                    Next
                    Return Nothing
                End If
            End Get
        End Property

#End Region

#Region "Modify"

        ''' <summary>
        ''' Voegt een classificatie toe aan de verzameling.
        ''' </summary>
        ''' <param name="key">De indexsleutel van de toe te voegen classificatie</param>
        Public Function Add(key As String) As Boolean

            ThrowIfDisposed()
            Dim itm As ClassificationBase
            ' Unlike the indexer, this resolves the text through TryGetValue to the classification
            ' object, then adds that object. An unknown text returns False.
            If DirectCast(m_Parent, DataModel.ModelItemBase).Cube.Classifications.TryGetValue(key, itm) Then
                Return Add(itm)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Voegt een classificatie toe aan de verzameling.
        ''' </summary>
        ''' <param name="key">De classificatiesleutel van de toe te voegen classificatie</param>
        Public Function Add(key As ClassificationKey) As Boolean
            ' The key value must be known to the cube-wide register, or nothing is added and False
            ' is returned.
            Return AddByKeyValue(key.Value)
        End Function

        ''' <summary>
        ''' Voegt een classificatie toe aan de verzameling.
        ''' </summary>
        ''' <param name="classificationKeyValue">De indexsleutel van de toe te voegen classificatie</param>
        Friend Function AddByKeyValue(classificationKeyValue As Integer) As Boolean

            ThrowIfDisposed()
            Dim clh As ClassificationBase
            ' Resolving through the cube register means only a classification known to the cube
            ' can be added by key value.
            If DirectCast(m_Parent, DataModel.ModelItemBase).Cube.Classifications.TryGetValue(classificationKeyValue, clh) Then
                Return Add(clh)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Voegt een classificatie toe aan de verzameling.
        ''' </summary>
        ''' <param name="classification">De toe te voegen de classificatie</param>
        Public Function Add(classification As ClassificationBase) As Boolean

            ThrowIfDisposed()
            ' The duplicate check also covers classifications reached through an entry. One
            ' already present that way returns False and is not stored as a direct entry.
            If Not ContainsByKeyValue(classification.GetKey) Then
                ' The local dictionary is updated before the model-wide register is told. Both
                ' steps run together here and in RemoveByKeyValue so the two stay in step.
                m_Dictionary.Add(classification.GetKey, classification)
                Dim modelClhs = DirectCast(m_Parent, DataModel.ModelItemBase).Model.Classifications
                Call modelClhs.ColumnIsClassifiedBy(classification, m_Parent)
                Return True
            Else
                Return False
            End If

        End Function

#End Region

#Region "Inspect"

        ''' <summary>
        ''' Bepaalt of de classificatie als impliciete classificatie toegepast is.
        ''' </summary>
        ''' <param name="key">De indexsleutel van de classificatie die wordt gezocht</param>
        ''' <returns><c>True</c>, indien gevonden; anders, <c>False</c></returns>
        ''' <remarks>Een indirect gekoppelde classificatie wordt ook gevonden.</remarks>
        Public Function Contains(key As String) As Boolean

            ThrowIfDisposed()
            Dim result As Integer
            If DirectCast(m_Parent, DataModel.ModelItemBase).Cube.Classifications.TryGetKeyValue(key, result) Then
                ' Like the other Contains overloads, this answers True for a classification
                ' reached only through another entry.
                Return ContainsByKeyValue(result)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Bepaalt of de classificatie als impliciete classificatie toegepast is.
        ''' </summary>
        ''' <param name="item">De classificatie die wordt gezocht</param>
        ''' <returns><c>True</c>, indien gevonden; anders, <c>False</c></returns>
        ''' <remarks>Een indirect gekoppelde classificatie wordt ook gevonden.</remarks>
        Public Function Contains(item As ClassificationBase) As Boolean
            Return ContainsByKeyValue(item.GetKey)
        End Function

        ''' <summary>
        ''' Bepaalt of de classificatie als impliciete classificatie toegepast is.
        ''' </summary>
        ''' <param name="key">De classificatiesleutel van de classificatie die wordt gezocht</param>
        ''' <returns><c>True</c>, indien gevonden; anders, <c>False</c></returns>
        ''' <remarks>Een indirect gekoppelde classificatie wordt ook gevonden.</remarks>
        Public Function Contains(key As ClassificationKey) As Boolean
            Return ContainsByKeyValue(key.Value)
        End Function

        ''' <summary>
        ''' Bepaalt of de classificatie als impliciete classificatie toegepast is.
        ''' </summary>
        ''' <param name="classificationKeyValue">De indexsleutel van de classificatie die wordt gezocht</param>
        ''' <returns><c>True</c>, indien gevonden; anders, <c>False</c></returns>
        ''' <remarks>Een indirect gekoppelde classificatie wordt ook gevonden.</remarks>
        Friend Function ContainsByKeyValue(classificationKeyValue As Integer) As Boolean
            ThrowIfDisposed()
            If m_Dictionary.ContainsKey(classificationKeyValue) Then
                Return True
            Else
                For Each entry In Me
                    Dim clh As ClassificationBase
                    If entry.FindParentByKey(classificationKeyValue, clh) Then
                        Return True
                    End If
                Next
                Return False
            End If
        End Function

        ''' <summary>
        ''' Bepaalt of de classificatie rechtstreeks toegepast is.
        ''' </summary>
        ''' <param name="key">De indexsleutel van de classificatie die wordt gezocht</param>
        ''' <returns><c>True</c>, indien gevonden; anders, <c>False</c></returns>
        ''' <remarks>Een indirect gekoppelde classificatie wordt NIET gevonden.</remarks>
        Public Function ContainsDirectly(key As String) As Boolean

            ThrowIfDisposed()
            Dim val As Integer
            If DirectCast(m_Parent, DataModel.ModelItemBase).Cube.Classifications.TryGetKeyValue(key, val) Then
                Return ContainsDirectlyByKeyValue(val)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Bepaalt of de classificatie rechtstreeks toegepast is.
        ''' </summary>
        ''' <param name="item">De classificatie die wordt gezocht</param>
        ''' <returns><c>True</c>, indien gevonden; anders, <c>False</c></returns>
        ''' <remarks>Een indirect gekoppelde classificatie wordt NIET gevonden.</remarks>
        Public Function ContainsDirectly(item As ClassificationBase) As Boolean
            Return ContainsDirectlyByKeyValue(item.GetKey)
        End Function

        ''' <summary>
        ''' Bepaalt of de classificatie rechtstreeks toegepast is.
        ''' </summary>
        ''' <param name="key">De classificatiesleutel van de classificatie die wordt gezocht</param>
        ''' <returns><c>True</c>, indien gevonden; anders, <c>False</c></returns>
        ''' <remarks>Een indirect gekoppelde classificatie wordt NIET gevonden.</remarks>
        Public Function ContainsDirectly(key As ClassificationKey) As Boolean
            Return ContainsDirectlyByKeyValue(key.Value)
        End Function

        ''' <summary>
        ''' Bepaalt of de classificatie rechtstreeks toegepast is.
        ''' </summary>
        ''' <param name="classificationKeyValue">De indexsleutel van de classificatie die wordt gezocht</param>
        ''' <returns><c>True</c>, indien gevonden; anders, <c>False</c></returns>
        ''' <remarks>Een indirect gekoppelde classificatie wordt NIET gevonden.</remarks>
        Friend Function ContainsDirectlyByKeyValue(classificationKeyValue As Integer) As Boolean
            ThrowIfDisposed()
            ' Direct entries only, with no search through the entries themselves.
            Return m_Dictionary.ContainsKey(classificationKeyValue)
        End Function

#End Region

#Region "Delete"

        ''' <summary>
        ''' Verwijdert een classificatie van de verzameling.
        ''' </summary>
        ''' <param name="key">De indexsleutel van de te verwijderen classificatie</param>
        Public Function Remove(key As String) As Boolean

            ThrowIfDisposed()
            Dim clh As ClassificationBase
            ' Only a direct entry can be removed. A classification the column carries only through
            ' another entry gives False and stays reachable.
            Return (If(DirectCast(m_Parent, DataModel.ModelItemBase).Cube.Classifications.TryGetValue(key, clh), RemoveByKeyValue(clh.GetKey), False))

        End Function

        ''' <summary>
        ''' Verwijdert een classificatie van de verzameling.
        ''' </summary>
        ''' <param name="item">De te verwijderen classificatie</param>
        Public Function Remove(item As ClassificationBase) As Boolean
            Return RemoveByKeyValue(item.GetKey)
        End Function

        ''' <summary>
        ''' Verwijdert een classificatie van de verzameling.
        ''' </summary>
        ''' <param name="key">De classificatiesleutel van de te verwijderen classificatie</param>
        Public Function Remove(key As ClassificationKey) As Boolean
            Return RemoveByKeyValue(key.Value)
        End Function

        ''' <summary>
        ''' Verwijdert een classificatie van de verzameling.
        ''' </summary>
        ''' <param name="classificationKeyValue">De indexsleutel van de te verwijderen classificatie</param>
        Friend Function RemoveByKeyValue(classificationKeyValue As Integer) As Boolean
            Dim result As Boolean
            ThrowIfDisposed()
            ' The register is told only when a direct entry was actually dropped, so removing an
            ' absent key leaves the register untouched.
            If m_Dictionary.Remove(classificationKeyValue) Then
                Dim modelClhs = DirectCast(m_Parent, DataModel.ModelItemBase).Model.Classifications
                Call modelClhs.ColumnIsNotClassifiedBy(classificationKeyValue, m_Parent)
                result = True
            Else
                result = False
            End If
            Return result
        End Function

#End Region

#Region "Serial Operations"

        ''' <summary>
        ''' Yields only direct entries. Adding or removing while enumerating makes the dictionary
        ''' enumerator throw InvalidOperationException.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of ClassificationBase) Implements IEnumerable(Of ClassificationBase).GetEnumerator
            Return m_Dictionary.Values.GetEnumerator()
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

#End Region

#Region "IDisposable Support"

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return m_IsDisposed
            End Get
        End Property

        Friend Sub Detach()
            'Detach.
            If Not Me.IsDisposed Then
                ' Every direct entry is withdrawn from the model-wide register before the
                ' dictionary is dropped. Release on its own would leave those register entries in
                ' place.
                For Each item As ClassificationBase In Me
                    ' A failure for one entry is swallowed, so the remaining entries are still
                    ' withdrawn and Release still runs.
                    Try
                        DirectCast(m_Parent, DataModel.ModelItemBase).Model.Classifications.ColumnIsNotClassifiedBy(item.GetKey, m_Parent)
                    Catch ex As Exception
                    End Try
                Next
                Me.Release()
            End If
        End Sub

        ''' <summary>
        ''' Release does not tell the register anything. Use Detach when the register must stay in
        ''' step. Afterwards every guarded member throws ObjectDisposedException.
        ''' </summary>
        Friend Sub Release()
            Me.m_Dictionary.Clear()
            m_Dictionary = Nothing
            m_Parent = Nothing
            m_IsDisposed = True
        End Sub

#End Region

        Private Sub ThrowIfDisposed()
            ' The exception names the full type, so the message shows which collection was used
            ' after release.
            If m_IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub

    End Class

End Namespace
