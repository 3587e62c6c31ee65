' Keeps a model's row group categories in a dictionary, with at most one category per
' classification key. New categories go through AddVerbose, which raises the model's added event.
' Categories read from a stream section are added without that event. Lookups by string key are
' first resolved to a classification through the model's cube. Clear disposes every category and
' starts a fresh dictionary, and Dispose calls Clear before dropping the model and dictionary
' references.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
Public Class ModelRowGroupCategoryCollection
    Implements IEnumerable(Of RowGroupCategory)

    ''' <summary>
    ''' Owning model, used to resolve string keys through its cube and to raise the added and
    ''' removed events.
    ''' </summary>
    Private _model As Model

    Private _dictionary As Dictionary(Of ClassificationKey, RowGroupCategory)

    Friend Sub New(parent As Model)
        _model = parent
        InitializeCollection()
    End Sub

    Private Sub InitializeCollection()
        _dictionary = New Dictionary(Of ClassificationKey, RowGroupCategory)()
    End Sub

#Region "properties"

    Public ReadOnly Property Model As Model
        Get
            Return _model
        End Get
    End Property

#End Region

#Region "methods"

    ''' <summary>
    ''' Returns the existing category when one is already registered, without raising an event.
    ''' Calling Add twice with the same classification yields the same instance and a single added
    ''' event.
    ''' </summary>
    Public Function Add(classification As ClassificationBase) As RowGroupCategory
        Dim category As RowGroupCategory
        If Not Contains(classification) Then
            category = New RowGroupCategory(classification, Me)
            AddVerbose(category)
        Else
            category = Me(classification)
        End If
        Return category
    End Function

    ''' <summary>
    ''' Builds the category from a stream section and raises no added event. Dictionary.Add throws
    ''' ArgumentException if the key is already present.
    ''' </summary>
    Friend Sub AddExisting(reader As StreamSectionReader, disposeReader As Boolean)
        Dim category = New RowGroupCategory(Me, reader, disposeReader)
        _dictionary.Add(category.Classification.Key, category)
    End Sub

    ''' <summary>
    ''' The category is stored before the event is raised, so handlers can already find it in the
    ''' collection. A duplicate key throws before any event is raised.
    ''' </summary>
    Friend Sub AddVerbose(category As RowGroupCategory)
        _dictionary.Add(category.Classification.Key, category)
        _model.OnRowGroupCategoryAdded(New RowGroupCategoryAddedEventArgs(category))
    End Sub

    ''' <summary>
    ''' A string that the cube does not know returns False without touching the dictionary.
    ''' </summary>
    Public Function Remove(key As String) As Boolean
        Dim classification As ClassificationBase = Nothing
        If _model.Cube.Classifications.TryGetValue(key, classification) = True Then
            Return Remove(classification)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The removed event carries the classification, not the category. An absent key returns False
    ''' and raises no event.
    ''' </summary>
    Public Function Remove(classification As ClassificationBase) As Boolean
        Dim category As RowGroupCategory = Nothing
        If _dictionary.TryGetValue(classification.Key, category) = True Then
            _dictionary.Remove(classification.Key)
            _model.OnRowGroupCategoryRemoved(New RowGroupCategoryRemovedEventArgs(classification))
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Disposes each category, then swaps in a new empty dictionary instead of removing entries
    ''' inside the loop, which would invalidate the enumeration.
    ''' </summary>
    Public Sub Clear()
        For Each pair In _dictionary
            pair.Value.Dispose()
        Next
        InitializeCollection()
    End Sub

    ''' <summary>
    ''' Throws KeyNotFoundException when no category exists; TryGetCategory avoids the exception.
    ''' </summary>
    Default Public ReadOnly Property Item(classification As ClassificationBase) As RowGroupCategory
        Get
            Return Me(classification.Key)
        End Get
    End Property

    Default Public ReadOnly Property Item(key As ClassificationKey) As RowGroupCategory
        Get
            Return _dictionary(key)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _dictionary.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns False both when the cube has no such classification and when it has one without a
    ''' category.
    ''' </summary>
    Public Function Contains(key As String) As Boolean
        Dim classification As ClassificationBase = Nothing
        If _model.Cube.Classifications.TryGetValue(key, classification) = True Then
            Return Contains(classification)
        Else
            Return False
        End If
    End Function

    Public Function Contains(classification As ClassificationBase) As Boolean
        Return Contains(classification.Key)
    End Function

    Public Function Contains(key As ClassificationKey) As Boolean
        Return _dictionary.ContainsKey(key)
    End Function

    Public Function TryGetCategory(classification As ClassificationBase, ByRef category As RowGroupCategory) As Boolean
        Return TryGetCategory(classification.Key, category)
    End Function

    Public Function TryGetCategory(key As ClassificationKey, ByRef category As RowGroupCategory) As Boolean
        Return _dictionary.TryGetValue(key, category)
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Enumerates the dictionary values directly, so adding or removing categories during a For
    ''' Each invalidates the enumerator.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of RowGroupCategory) Implements IEnumerable(Of RowGroupCategory).GetEnumerator
        Return _dictionary.Values.GetEnumerator
    End Function

#End Region


#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' The flag makes repeated calls no-ops.
    ''' </summary>
    Friend Sub Dispose()
        If Not Me.IsDisposed Then
            Clear()
            _dictionary = Nothing
            _model = Nothing
            _disposedValue = True
        End If

    End Sub

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Throws ObjectDisposedException naming the runtime type once the collection is disposed.
    ''' </summary>
    Private Sub VerifyState()
        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.FullName)
        End If
    End Sub

#End Region

End Class
End Namespace
