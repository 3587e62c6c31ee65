' Keeps the classifications attached to one data cube column, keyed by each classification's Int32
' key value, and keeps the model's classification registry in step by registering the column on
' each successful add and unregistering it on each removal or on dispose. The public overloads
' that take a string code, a ClassificationKey or a ClassificationBase resolve to an Int32 key and
' forward to a Friend Int32 overload that holds the logic. Item and Contains also search inside
' the stored classifications, while ContainsDirectly checks only the stored keys. Once disposed,
' the guarded members throw ObjectDisposedException.
Namespace Identification

 ''' <summary>
 ''' This class implements a collection of classifications for a DataCube column.
 ''' </summary>
 Public NotInheritable Class ColumnClassificationCollection
  Implements IEnumerable(Of ClassificationBase)

  Private _column As DataModel.ColumnBase
  ''' <summary>
  ''' Holds only the classifications added directly, keyed by KeyValue; nested classifications
  ''' reachable through them are not stored here.
  ''' </summary>
  Private _classificationsCollection As Dictionary(Of Int32, ClassificationBase)
  Private _isDisposed As Boolean

  Friend Sub New(ByVal parent As DataModel.ColumnBase)
   _column = parent
   _classificationsCollection = New Dictionary(Of Int32, ClassificationBase)
  End Sub

  ''' <summary>
  ''' Only the column reference used for later lookups and registry calls is replaced; registrations
  ''' already made for the previous column are left as they are.
  ''' </summary>
  Friend Sub SetColumn(ByVal column As DataModel.ColumnBase)
   _column = column
  End Sub

  Public ReadOnly Property Count As Int32
   Get
    Return _classificationsCollection.Count
   End Get
  End Property

  ''' <summary>
  ''' Gets the classification identified by the specified code. Returns nothing (null) if not found.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal key As String) As ClassificationBase
   Get
    Throw_InvalidOperationException_IfDisposed()

    Dim classificationKeyValue As Int32

    ' The string code is turned into a key through the cube's classification list; an unknown code
    ' yields Nothing rather than an exception.
    If _column.Cube.Classifications.TryGetKeyValue(key, classificationKeyValue) Then Return Me.Item(classificationKeyValue)

    Return Nothing
   End Get
  End Property

  Default Public ReadOnly Property Item(ByVal key As ClassificationKey) As ClassificationBase
   Get
    Return Me.Item(key.Value)
   End Get
  End Property

  Default Friend ReadOnly Property Item(ByVal classificationKeyValue As Int32) As ClassificationBase
   Get
    Dim classification As ClassificationBase = Nothing
    Dim mixedClassification As ClassificationBase = Nothing

    Throw_InvalidOperationException_IfDisposed()

    ' A directly stored key is returned at once, without searching nested classifications.
    If _classificationsCollection.TryGetValue(classificationKeyValue, classification) Then Return classification

    ' Otherwise each stored classification is asked whether it holds the key, and the first
    ' match's out value mixedClassification is returned, so a key found only inside a stored
    ' classification still resolves.
    For Each classification In Me
     If classification.Contains(classificationKeyValue, mixedClassification) Then Return mixedClassification
    Next

    Return Nothing
   End Get
  End Property

  Public Overloads Function Add(ByVal key As String) As Boolean
   Dim classification As ClassificationBase = Nothing

   Throw_InvalidOperationException_IfDisposed()

   ' An unknown code returns False and leaves the collection and the registry unchanged.
   If _column.Cube.Classifications.TryGetValue(key, classification) = False Then
    Return False
   Else
    Return Me.Add(classification)
   End If
  End Function

  Public Overloads Function Add(ByVal key As ClassificationKey) As Boolean
   Return Me.Add(key.Value)
  End Function

  Friend Overloads Function Add(ByVal classificationKeyValue As Int32) As Boolean
   Dim classification As ClassificationBase = Nothing

   Throw_InvalidOperationException_IfDisposed()

   If _column.Cube.Classifications.TryGetValue(classificationKeyValue, classification) = False Then
    Return False
   Else
    Return Me.Add(classification)
   End If
  End Function

  Public Overloads Function Add(ByVal classification As ClassificationBase) As Boolean
   Throw_InvalidOperationException_IfDisposed()

   'already belongs to the collection
   If Me.Contains(classification.KeyValue) Then
    ' Contains also searches nested classifications, so a key already held inside a stored
    ' classification is refused here and nothing is registered.
    Return False
   Else
    ' Registration follows only a successful dictionary insert, so the column is registered at
    ' most once per directly stored classification.
    _classificationsCollection.Add(classification.KeyValue, classification)

    'we need to register the item (i.e. the column) to its corresponding Classification
    _column.Model.Classifications.RegisterItemForClassification(classification, _column)

    Return True
   End If
  End Function

  Public Overloads Function Contains(ByVal key As String) As Boolean
   Throw_InvalidOperationException_IfDisposed()

   Dim classificationKeyValue As Int32

   Return If(_column.Cube.Classifications.TryGetKeyValue(key, classificationKeyValue), Me.Contains(classificationKeyValue), False)
  End Function

  Public Overloads Function Contains(ByVal item As ClassificationBase) As Boolean
   Return Me.Contains(item.KeyValue)
  End Function

  Public Overloads Function Contains(ByVal key As ClassificationKey) As Boolean
   Return Me.Contains(key.Value)
  End Function

  ''' <summary>
  ''' Checks whether the specified classification is present in the
  ''' collection with due respect to dependent classes.
  ''' </summary>
  Friend Overloads Function Contains(ByVal classificationKeyValue As Int32) As Boolean
   Dim classification As ClassificationBase = Nothing
   Dim mixedClassification As ClassificationBase = Nothing

   Throw_InvalidOperationException_IfDisposed()

   ' Direct keys are checked before the slower walk through every stored classification.
   If _classificationsCollection.ContainsKey(classificationKeyValue) Then
    Return True
   Else
    For Each classification In Me
     If classification.Contains(classificationKeyValue, mixedClassification) Then Return True
    Next

    Return False
   End If
  End Function

  Public Overloads Function ContainsDirectly(ByVal key As String) As Boolean
   Throw_InvalidOperationException_IfDisposed()

   Dim classificationKeyValue As Int32

   Return If(_column.Cube.Classifications.TryGetKeyValue(key, classificationKeyValue), Me.ContainsDirectly(classificationKeyValue), False)
  End Function

  Public Overloads Function ContainsDirectly(ByVal item As ClassificationBase) As Boolean
   Return Me.ContainsDirectly(item.KeyValue)
  End Function

  Public Overloads Function ContainsDirectly(ByVal key As ClassificationKey) As Boolean
   Return Me.ContainsDirectly(key.Value)
  End Function

  Friend Overloads Function ContainsDirectly(ByVal classificationKeyValue As Int32) As Boolean
   Throw_InvalidOperationException_IfDisposed()

   ' With no nested search, this can return False for a key for which Contains returns True.
   Return _classificationsCollection.ContainsKey(classificationKeyValue)
  End Function

  Public Overloads Function Remove(ByVal key As String) As Boolean
   Dim classification As ClassificationBase = Nothing

   Throw_InvalidOperationException_IfDisposed()

   If _column.Cube.Classifications.TryGetValue(key, classification) = False Then
    Return False
   Else
    ' The code is resolved through the cube's classification list, then removed by its KeyValue.
    Return Me.Remove(classification.KeyValue)
   End If
  End Function

  Public Overloads Function Remove(ByVal item As ClassificationBase) As Boolean
   Return Me.Remove(item.KeyValue)
  End Function

  Public Overloads Function Remove(ByVal key As ClassificationKey) As Boolean
   Return Me.Remove(key.Value)
  End Function

  Friend Overloads Function Remove(ByVal classificationKeyValue As Int32) As Boolean
   Throw_InvalidOperationException_IfDisposed()

   ' Only directly stored keys can be removed; a key reachable only through a stored
   ' classification returns False and the registry is left unchanged.
   If _classificationsCollection.Remove(classificationKeyValue) = False Then
    Return False
   Else
    'we need to un-register the item (i.e. the column) of its corresponding Classification
    _column.Model.Classifications.UnRegisterItemOfClassification(classificationKeyValue, _column)

    Return True
   End If
  End Function

  ''' <summary>
  ''' Implements the IEnumerable object.
  ''' </summary>
  Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of ClassificationBase) Implements System.Collections.Generic.IEnumerable(Of ClassificationBase).GetEnumerator
   ' Yields only directly stored classifications; the order is whatever the dictionary gives.
   Return _classificationsCollection.Values.GetEnumerator
  End Function

  ''' <summary>
  ''' This function has been implicitly coded so that a ColumnClassificationCollection object can
  ''' be used in a for-each loop.
  ''' </summary>
  Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
   Return Me.GetEnumerator
  End Function

  Public ReadOnly Property IsDisposed As Boolean
   Get
    Return _isDisposed
   End Get
  End Property

  Friend Sub Dispose()
   ' A second call returns at once, so the column is not unregistered twice.
   If Me.IsDisposed Then Return

   For Each classification As ClassificationBase In Me
    ' The empty Catch lets a failed unregister neither stop the loop nor skip ReleaseResources, so
    ' disposal always completes.
    Try
     _column.Model.Classifications.UnRegisterItemOfClassification(classification.KeyValue, _column)
    Catch ex As Exception
    End Try
   Next

   Me.ReleaseResources()
  End Sub

  ''' <summary>
  ''' Drops the stored classifications and the column without touching the registry; Dispose runs
  ''' the unregister loop first and then calls this.
  ''' </summary>
  Friend Sub ReleaseResources()
   _classificationsCollection.Clear()
   _classificationsCollection = Nothing
   _column = Nothing
   _isDisposed = True
  End Sub

  Private Sub Throw_InvalidOperationException_IfDisposed()
   ' ObjectDisposedException derives from InvalidOperationException, so callers catching either
   ' type see this error.
   If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
  End Sub

 End Class

 ''' <summary>
 ''' Adds nothing to ItemIdentityCollection beyond a Friend constructor that passes the owning
 ''' column to the base.
 ''' </summary>
 Public NotInheritable Class ColumnIdentityCollection
  Inherits ItemIdentityCollection

  Friend Sub New(ByVal parent As DataModel.ColumnBase)
   MyBase.New(parent)
  End Sub
 End Class
End Namespace
