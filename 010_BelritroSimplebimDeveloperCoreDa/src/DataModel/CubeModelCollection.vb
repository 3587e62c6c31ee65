' Keeps a cube's models in a dictionary keyed by each model's integer key value, and reads and
' writes them as one stream section. The stream constructors and LoadModels read an Int32 count
' and then that many serialized models, adding each through AddInner, and Save writes the same
' count-then-models layout back. Remove and Clear dispose models and do not edit the dictionary
' themselves, while RemoveInner is the Friend entry that deletes a key. Dispose clears all models
' before it releases the cube and the dictionary.
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    Public NotInheritable Class CubeModelCollection
        Implements IEnumerable(Of Model)

        ''' <summary>
        ''' Passed to every Model this collection creates and is set to Nothing on Dispose.
        ''' </summary>
        Private _cube As Cube

        ''' <summary>
        ''' Key is Model.KeyValue, so two models with the same key value cannot both be held.
        ''' </summary>
        Private _modelsDict As Dictionary(Of Integer, Model)

        Private _isDisposed As Boolean

        ''' <summary>
        ''' Reads an Int32 count and then that many models, passing False as Model's fourth argument
        ''' where LoadModels passes True; a count of zero or less reads no models.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Friend Sub New(ByVal parent As Cube, ByVal reader As StreamSectionReader, ByVal modelSectionType As Cube.SectionType, ByVal validateReferencesInStream As Boolean, ByVal dropInvalidReferencesInStream As Boolean, ByVal cubeModelLayer As ICubeModelLayer, ByVal invalidActors As HashSet(Of Integer))
            MyClass.New(parent)

            Dim i As Integer

            Dim modelsCount As Integer = reader.ReadInt32()

            For i = 1 To modelsCount
                Dim model As New Model(_cube, reader, modelSectionType, False, validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer, invalidActors)

                AddInner(model)

            Next
        End Sub

        ''' <summary>
        ''' Appends to whatever is already held, so a streamed model whose key value is already
        ''' present makes Dictionary.Add throw ArgumentException, with the models read before it
        ''' still added.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Friend Sub LoadModels(ByVal reader As StreamSectionReader, ByVal modelSectionType As Cube.SectionType, ByVal validateReferencesInStream As Boolean, ByVal dropInvalidReferencesInStream As Boolean, ByVal cubeModelLayer As ICubeModelLayer, ByVal invalidactors As HashSet(Of Integer))
            Dim i As Integer

            Dim modelsCount As Integer = reader.ReadInt32()

            For i = 1 To modelsCount
                Dim model As New Model(_cube, reader, modelSectionType, True, validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer, invalidactors)

                AddInner(model)

            Next
        End Sub

        ''' <summary>
        ''' With no collection given, this collection's own models are written, otherwise the given
        ''' collection's; either way the Int32 count comes first, which is the layout the reading
        ''' constructors and LoadModels expect.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Friend Sub Save(ByVal writer As StreamSectionWriter, ByVal modelCollection As ModelCollection)
            If modelCollection Is Nothing Then

                writer.WriteInt32(Count)

                For Each model As Model In Me
                    model.Serialize(writer)
                Next
            Else

                writer.WriteInt32(modelCollection.Count)

                For Each model As Model In modelCollection
                    model.Serialize(writer)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Every other constructor chains here, so _cube and _modelsDict are set before any model
        ''' is read.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Friend Sub New(ByVal parent As Cube)
            _cube = parent
            _modelsDict = New Dictionary(Of Integer, Model)
        End Sub

        ''' <summary>Reads the models of a cube stream of the current layout (Cube's stream constructor).</summary>
        Friend Sub New(ByVal parent As Cube, ByVal reader As StreamSectionReader, ByVal validateReferencesInStream As Boolean, ByVal dropInvalidReferencesInStream As Boolean, ByVal cubeModelLayer As ICubeModelLayer, ByVal streamVersion As String)
            ' Supplies the CubeModels object type as the section type and a fresh empty
            ' invalid-actor set.
            Me.New(parent, reader, CType(CubeStreamObjectType.CubeModels, Cube.SectionType), validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer, New HashSet(Of Integer))
        End Sub

        Public ReadOnly Property Count() As Integer
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                Return _modelsDict.Count
            End Get
        End Property

        ''' <summary>
        ''' This default property returns whether the key is present, not the model; use Item to get
        ''' the model.
        ''' </summary>
        Default Public ReadOnly Property Contains(ByVal keyValue As Integer) As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                Return _modelsDict.ContainsKey(keyValue)
            End Get
        End Property

        Default Public ReadOnly Property Contains(ByVal key As ModelKey) As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                Return _modelsDict.ContainsKey(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Throws KeyNotFoundException when no model has this key value.
        ''' </summary>
        Public ReadOnly Property Item(ByVal keyValue As Integer) As Model
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                Return _modelsDict.Item(keyValue)
            End Get
        End Property

        Public ReadOnly Property Item(ByVal key As ModelKey) As Model
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                Return _modelsDict.Item(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when empty; otherwise the first model in dictionary enumeration order,
        ''' which is not guaranteed to be insertion order once entries have been removed.
        ''' </summary>
        Public ReadOnly Property First() As Model
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                If _modelsDict.Count = 0 Then
                    Return Nothing
                End If
                Dim firstPair As KeyValuePair(Of Integer, Model) = _modelsDict.First()
                Return firstPair.Value
            End Get
        End Property

        ''' <summary>
        ''' The new model is in the dictionary before RaiseModelAdded runs, so event handlers can
        ''' already look it up by its key.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Add() As Model
            Dim model As New Model(_cube)

            AddInner(model)

            _cube.RaiseModelAdded(model.Key)

            Return model
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)> Private Sub AddInner(ByVal model As Model)

            _modelsDict.Add(model.KeyValue, model)
        End Sub

        ''' <summary>
        ''' Returns False for an unknown key; for a known key the model is disposed, and this method
        ''' does not remove the dictionary entry itself.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Public Function Remove(ByVal key As ModelKey) As Boolean
            If Not _modelsDict.ContainsKey(key.Value) Then
                Return False
            End If
            _modelsDict.Item(key.Value).Dispose()
            Return True
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)> Friend Sub RemoveInner(ByVal model As Model)
            _modelsDict.Remove(model.KeyValue)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)> Public Sub Clear()

            CheckDisposed()

            ' Models are copied to a list first, so that disposing them can change the dictionary
            ' without breaking enumeration over its live Values view.
            Dim modelsToRemove As New List(Of Model)

            Dim model As Model = Nothing

            For Each model In Me
                modelsToRemove.Add(model)
            Next

            For Each model In modelsToRemove
                model.Dispose()
            Next
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)> Public Function GetEnumerator() As IEnumerator(Of Model) Implements IEnumerable(Of Model).GetEnumerator
            ' Enumerates the dictionary's live Values, so adding or removing models during a For
            ' Each throws InvalidOperationException.
            Return _modelsDict.Values.GetEnumerator()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)> Private Function System_Collections_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' Runs only once; Clear must come before the fields are set to Nothing because it
        ''' enumerates the dictionary.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Friend Sub Dispose()
            If Not IsDisposed Then
                Clear()
                _cube = Nothing
                _modelsDict = Nothing

                _isDisposed = True
            End If
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)> Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' In this file only Clear calls this check, so the other members do not test IsDisposed
        ''' themselves.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)> Private Sub CheckDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

    End Class

End Namespace
