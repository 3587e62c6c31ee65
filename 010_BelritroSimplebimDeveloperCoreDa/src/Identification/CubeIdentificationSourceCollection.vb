' Keeps the identification sources of one cube in two dictionaries: one from an integer index to
' the source, and one from the source key string to that index. Sources enter through Add, or
' while a cube stream is read; both paths go through AddSourceCore, which keeps the two
' dictionaries in step. Reading builds a map from the indexes stored in the stream to the indexes
' used in memory, and the constructor hands that map to the parent cube. The index counter is
' Shared, so every collection draws from one sequence of numbers.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Identification

''' <summary>
''' Dictionary with all imported identification systems.
''' Allows adding new sources and obtaining sources by key.
''' </summary>
Public NotInheritable Class CubeIdentificationSourceCollection

    Private mSources As Dictionary(Of Integer, IdentificationSource)
    Private mSourceKeyIndex As Dictionary(Of String, Integer)
    Private mParent As Cube
    ''' <summary>
    ''' Shared by all instances, so an index handed out in one cube's collection is never handed out
    ''' again by auto-numbering in another cube in the same process.
    ''' </summary>
    Private Shared mSourceLastIndex As Integer


#Region "Internal"

    ''' <summary>
    ''' Returns a map from stream index to in-memory index. For example, if stream entry 5 has key
    ''' "A" and "A" already sits at index 2, the map gets 5→2. If "A" is new and the counter is 7,
    ''' "A" is added at 8 and the map gets 5→8. Dictionary.Add throws if the stream repeats an
    ''' index.
    ''' </summary>
    Friend Function ReadIdentificationSources(reader As StreamSectionReader) As Dictionary(Of Integer, Integer)
        Dim translation As New Dictionary(Of Integer, Integer)
        Dim count As Integer = reader.ReadInt32()
        For i As Integer = 1 To count
            Dim sourceKeyIndex As Integer = reader.ReadInt32()
            Dim sourceKey As String = reader.ReadString
            Dim name As String = reader.ReadString
            Dim semanticLevel As Integer = reader.ReadInt32()
            Dim sourceRef As Uri = reader.ReadUri
            Dim defbase As Uri = reader.ReadUri
            Dim wasFound As Boolean = False
            ' A linear scan by key string; matching an existing key reuses it instead of letting
            ' AddSourceCore throw on the duplicate.
            For Each s As IdentificationSource In mSources.Values
                If s.SourceKey = sourceKey Then
                    translation.Add(sourceKeyIndex, s.SourceKeyIndex)
                    wasFound = True
                    Exit For
                End If
            Next
            If Not wasFound Then
                Dim s As New IdentificationSource(sourceKey, name, semanticLevel, sourceRef, defbase)
                ' Incrementing here and passing the result as a forced index gives the same number
                ' as auto-numbering, but it is taken from the shared counter.
                mSourceLastIndex += 1
                AddSourceCore(s, mSourceLastIndex)
                translation.Add(sourceKeyIndex, s.SourceKeyIndex)
            End If
        Next
        Return translation
    End Function

    ''' <summary>
    ''' Both branches collect every source in dictionary order, so the models argument does not
    ''' change the output.
    ''' </summary>
    Friend Sub WriteIdentificationSource(writer As StreamSectionWriter, models As ModelCollection)
        Dim names As New List(Of IdentificationSource)
        If models IsNot Nothing Then
            For Each name As IdentificationSource In mSources.Values
                names.Add(name)
            Next
        Else
            For Each name As IdentificationSource In mSources.Values
                names.Add(name)
            Next
        End If
        ' The count and then six fields per source, in the exact order that
        ' ReadIdentificationSources expects.
        writer.WriteInt32(names.Count)
        For Each n As IdentificationSource In names
            writer.WriteInt32(n.Key.Value)
            writer.WriteString(n.SourceKey)
            writer.WriteString(n.Name)
            writer.WriteInt32(n.SemanticLevel)
            writer.WriteUri(n.SourceReference)
            writer.WriteUri(n.DefinitionReferenceBase)
        Next
    End Sub

    ''' <summary>
    ''' Reads the same layout and merges by key in the same way as ReadIdentificationSources.
    ''' </summary>
    Friend Function ReadIdentificationSources2(reader As StreamSectionReader) As Dictionary(Of Integer, Integer)
        Dim translation As New Dictionary(Of Integer, Integer)
        Dim count As Integer = reader.ReadInt32()
        For i As Integer = 1 To count
            Dim sourceKeyIndex As Integer = reader.ReadInt32()
            Dim sourceKey As String = reader.ReadString
            Dim name As String = reader.ReadString
            Dim semanticLevel As Integer = reader.ReadInt32()
            Dim sourceRef As Uri = reader.ReadUri
            Dim defbase As Uri = reader.ReadUri

            Dim wasFound As Boolean = False
            For Each s As IdentificationSource In mSources.Values
                If s.SourceKey = sourceKey Then
                    translation.Add(sourceKeyIndex, s.SourceKeyIndex)
                    wasFound = True
                    Exit For
                End If
            Next
            If Not wasFound Then
                Dim s As New IdentificationSource(sourceKey, name, semanticLevel, sourceRef, defbase)
                mSourceLastIndex += 1
                AddSourceCore(s, mSourceLastIndex)
                translation.Add(sourceKeyIndex, s.SourceKeyIndex)
            End If
        Next
        Return translation
    End Function

#End Region

#Region "Constructor"

    Friend Sub New(parent As Cube)
        mSources = New Dictionary(Of Integer, IdentificationSource)
        mSourceKeyIndex = New Dictionary(Of String, Integer)
        mParent = parent
    End Sub

    ''' <summary>Reads the sources of a cube stream (Cube's stream constructor); the cube keeps the map of their stream keys.</summary>
    Friend Sub New(parent As Cube, reader As StreamSectionReader)
        Me.New(parent)
        ' Callers later use this map to turn the source indexes stored in the stream into the
        ' indexes of this collection.
        parent._streamIdentificationSources = ReadIdentificationSources(reader)
    End Sub

    ''' <summary>
    ''' Reads the same layout whatever the streamVersion is.
    ''' </summary>
    Friend Sub New(parent As Cube, reader As StreamSectionReader, streamVersion As String)
        Me.New(parent, reader)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' An unknown key gives a key with value -1 rather than an exception.
    ''' </summary>
    Default Public ReadOnly Property Key(sourceKey As String) As IdentificationSourceKey
        Get
            ThrowIfDisposed()
            If mSourceKeyIndex.ContainsKey(sourceKey) Then
                Return New IdentificationSourceKey(mSourceKeyIndex(sourceKey))
            Else
                Return New IdentificationSourceKey(-1)
            End If
        End Get
    End Property

#End Region

#Region "Functions"

    Public Function Add(sourceKey As String, name As String, semanticLevel As SemanticLevel, sourceReference As Uri) As IdentificationSource
        Return Add(sourceKey, name, semanticLevel, sourceReference, Nothing)
    End Function

    ''' <summary>
    ''' Passes -1 so that AddSourceCore takes the next number from the shared counter.
    ''' </summary>
    Public Function Add(sourceKey As String, name As String, semanticLevel As SemanticLevel, sourceReference As Uri, definitionReferenceBase As Uri) As IdentificationSource
        ThrowIfDisposed()
        Dim newSource As New IdentificationSource(sourceKey, name, semanticLevel, sourceReference, definitionReferenceBase)
        AddSourceCore(newSource, -1)
        Return newSource
    End Function

    ''' <summary>
    ''' The duplicate check runs before anything changes, so a rejected source leaves both
    ''' dictionaries untouched. A forced index larger than the counter raises the counter. For
    ''' example, with the counter at 3, forcing 10 sets it to 10, and the next automatic index is
    ''' 11. A forced index already in use makes mSources.Add throw after the source's index has been
    ''' set.
    ''' </summary>
    Private Function AddSourceCore(source As IdentificationSource, forceNewIndex As Integer) As IdentificationSourceKey
        If mSourceKeyIndex.ContainsKey(source.SourceKey) Then
            Throw New Exception(LS(573))
        End If
        If forceNewIndex = -1 Then
            mSourceLastIndex += 1
            source.SourceKeyIndex = mSourceLastIndex
        Else
            source.SourceKeyIndex = forceNewIndex
            If forceNewIndex > mSourceLastIndex Then
                mSourceLastIndex = forceNewIndex
            End If
        End If
        mSources.Add(source.SourceKeyIndex, source)
        mSourceKeyIndex.Add(source.SourceKey, source.SourceKeyIndex)
        Return source.Key
    End Function

    Public ReadOnly Property Contains(key As IdentificationSourceKey) As Boolean
        Get
            ThrowIfDisposed()
            Return mSources.ContainsKey(key.Value)
        End Get
    End Property
    Public ReadOnly Property Contains(item As IdentificationSource) As Boolean
        Get
            ThrowIfDisposed()
            Return Contains(item.Key)
        End Get
    End Property
    Public ReadOnly Property Contains(key As String) As Boolean
        Get
            ThrowIfDisposed()
            Return mSourceKeyIndex.ContainsKey(key)
        End Get
    End Property

    ''' <summary>
    ''' Dictionary indexing throws KeyNotFoundException for a missing index, unlike the Integer and
    ''' String overloads, which return Nothing.
    ''' </summary>
    Public ReadOnly Property Item(key As IdentificationSourceKey) As IdentificationSource
        Get
            ThrowIfDisposed()
            Return mSources(key.Value)
        End Get
    End Property

    Friend ReadOnly Property Item(keyValue As Integer) As IdentificationSource
        Get
            Dim source As IdentificationSource = Nothing
            ThrowIfDisposed()
            If mSources.TryGetValue(keyValue, source) Then
                Return source
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Item(key As String) As IdentificationSource
        Get
            ThrowIfDisposed()
            If mSourceKeyIndex.ContainsKey(key) Then
                ' Resolves the string to its index, then looks it up through the Integer overload.
                Return Me.Item(mSourceKeyIndex(key))
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Built on Item(String), so a missing key sets item to Nothing and returns False.
    ''' </summary>
    Public Function TryGetValue(key As String, ByRef item As IdentificationSource) As Boolean
        ThrowIfDisposed()
        item = Me.Item(key)
        Return item IsNot Nothing
    End Function


#End Region

#Region "Counters"

    Public ReadOnly Property Count() As Integer
        Get
            ThrowIfDisposed()
            Return mSources.Count
        End Get
    End Property

#End Region

#Region "Disposal"

    Private mIsDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return mIsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Calling this twice does nothing the second time. Afterwards, each member that calls
    ''' ThrowIfDisposed throws ObjectDisposedException.
    ''' </summary>
    Friend Sub Dispose()
        If Not IsDisposed Then
            If mSources IsNot Nothing Then
                For Each s As IdentificationSource In mSources.Values
                    ' Each owned source is disposed before the dictionary is dropped.
                    s.Dispose()
                Next
                mSources = Nothing
            End If
            If mSourceKeyIndex IsNot Nothing Then
                mSourceKeyIndex.Clear()
                mSourceKeyIndex = Nothing
            End If
            mParent = Nothing
            mIsDisposed = True
        End If
    End Sub

    Private Sub ThrowIfDisposed()
        If IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
    End Sub

#End Region

End Class

End Namespace
