Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    ''' <summary>
    ''' Holds at most one RowGroupCategory per ClassificationKey for a single Model. Add and Remove
    ''' raise the model's category events, but loading from a stream and Clear do not.
    ''' </summary>
    Public Class ModelRowGroupCategoryCollection

        Implements IEnumerable(Of RowGroupCategory)

#Region " Constructors "

        ''' <summary>
        ''' Creates a new collection attached to a given Data Model.
        ''' </summary>
        ''' <param name="parent">Data Model the collection is attached to</param>
        Friend Sub New(parent As Model)
            _model = parent
            Init()
        End Sub

#End Region

#Region " Model Property "

        ''' <summary>
        ''' Gets the parent object the collection is attached to. Its type is <see cref="Belritro.simplebim.Developer.Core.DataCube.DataModel.Model">Model</see>.
        ''' </summary>
        ''' <value>Parent Data Model</value>
        ''' <returns>Returns the parent Data Model.</returns>
        ''' <remarks>
        ''' Row Group Collection can be attached only to <see cref="Belritro.simplebim.Developer.Core.DataCube.DataModel.Model">Model</see>.
        ''' </remarks>
        Public ReadOnly Property Model As Model
            Get
                Return _model
            End Get
        End Property

#End Region

#Region " Add "

        ''' <summary>
        ''' Adds a new Row Group Category to the collection. If a category with a given key already exists in the collection, the existing category will be returned.
        ''' </summary>
        ''' <param name="classification">Classification object to be used as a key</param>
        ''' <returns>Returns a row group category object corresponding to the given classification object.</returns>
        Public Function Add(classification As ClassificationBase) As RowGroupCategory
            ' Adding the same classification twice returns the existing category and raises no
            ' event. Passing Nothing throws when .Key is read.
            If Contains(classification) Then Return Me(classification)
            ' The category is created with this collection as its owner before it is stored.
            Dim category As New RowGroupCategory(classification, Me)
            AddInternal(category)
            Return category
        End Function

#End Region

#Region " Internal add and remove "

        ''' <summary>
        ''' Unlike AddInternal, this raises no OnCategoryAdded event. There is no Contains check, so
        ''' a key already present makes Dictionary.Add throw ArgumentException.
        ''' </summary>
        Friend Sub AddFromStream(section As Serialization.StreamSectionReader, ignoreMarker As Boolean)
            Dim category As New RowGroupCategory(Me, section, ignoreMarker)
            categories.Add(category.Classification.Key, category)
        End Sub

        Friend Sub AddInternal(category As RowGroupCategory)
            ' A duplicate key throws here, before the event is raised, so no event fires for a
            ' rejected category.
            categories.Add(category.Classification.Key, category)
            _model.OnCategoryAdded(New RowGroupCategoryAddedEventArgs(category))
        End Sub

#End Region

#Region " Remove "

        ''' <summary>
        ''' Removes a row group category specified by the given classification.
        ''' </summary>
        ''' <param name="classification">Classification object representing the removed category</param>
        ''' <returns>Returns true of the classification was removed from the collection, false if it was not found.</returns>
        Public Function Remove(classification As ClassificationBase) As Boolean
            Dim category As RowGroupCategory = Nothing
            ' A missing classification returns False and raises no event.
            If Not categories.TryGetValue(classification.Key, category) Then Return False

            categories.Remove(classification.Key)
            ' The event args carry the classification, not the removed category.
            _model.OnCategoryRemoved(New RowGroupCategoryRemovedEventArgs(classification))
            Return True
        End Function

#End Region

        Public Sub Clear()
            ' Every category is cleared first. Init then swaps in a new dictionary instead of
            ' emptying this one, so the loop is not disturbed. No removal events are raised.
            For Each c As RowGroupCategory In categories.Values
                c.Clear()
            Next
            Init()
        End Sub

#Region " Retrieval "

        ''' <summary>
        ''' Gets a row group category specified by a given classification.
        ''' </summary>
        ''' <param name="classification">Classification object to be used as a key</param>
        ''' <returns>Returns a row group category object corresponding to the given classification object.</returns>
        Public Default ReadOnly Property Item(classification As ClassificationBase) As RowGroupCategory
            Get
                ' Throws KeyNotFoundException when the key is absent. Use Contains or
                ' TryGetCategory to avoid it.
                Return Me(classification.Key)
            End Get
        End Property

        ''' <summary>
        ''' Gets a row group category specified by a given classification key.
        ''' </summary>
        ''' <param name="key">Classification key to be used as a key</param>
        ''' <returns>Returns a row group category object corresponding to the given classification key.</returns>
        Public Default ReadOnly Property Item(key As ClassificationKey) As RowGroupCategory
            Get
                Return categories.Item(key)
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of <see cref="Belritro.simplebim.Developer.Core.DataCube.DataModel.RowGroupCategory">RowGroupCategory</see> objects in the collection.
        ''' </summary>
        ''' <value>Number of categories</value>
        ''' <returns>Returns number of categories in the collection.</returns>
        Public ReadOnly Property Count As Integer
            Get
                Return categories.Count
            End Get
        End Property

#Region " Contains "

        ''' <summary>
        ''' Checks if a row group category with a given classification exists in the collection.
        ''' </summary>
        ''' <param name="classification">Classification object</param>
        ''' <returns>Returns <b>True</b> if a category for the given classification is found, <b>False</b> otherwise.</returns>
        Public Function Contains(classification As ClassificationBase) As Boolean
            Return Contains(classification.Key)
        End Function

        ''' <summary>
        ''' Checks if a row group category with a given classification key exists in the collection.
        ''' </summary>
        ''' <param name="key">Classification key</param>
        ''' <returns>Returns <b>True</b> if a category for the given classification key is found, <b>False</b> otherwise.</returns>
        Public Function Contains(key As ClassificationKey) As Boolean
            Return categories.ContainsKey(key)
        End Function

#End Region

        Public Function TryGetCategory(classification As ClassificationBase, ByRef category As RowGroupCategory) As Boolean
            Return TryGetCategory(classification.Key, category)
        End Function

        ''' <summary>
        ''' When the key is absent, returns False and sets category to Nothing.
        ''' </summary>
        Public Function TryGetCategory(key As ClassificationKey, ByRef category As RowGroupCategory) As Boolean
            Return categories.TryGetValue(key, category)
        End Function

#End Region

#Region " Enumerator "

        Public Function GetEnumerator() As IEnumerator(Of RowGroupCategory) Implements IEnumerable(Of RowGroupCategory).GetEnumerator
            ' Order follows the dictionary's values. Calling Add or Remove during enumeration
            ' makes the enumerator throw InvalidOperationException.
            Return categories.Values.GetEnumerator
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#End Region

#Region " Dispose "

        Friend Sub Dispose()
            ' A second call returns without doing anything.
            If IsDisposed Then Return
            ' Clear must run while categories is still set, because it enumerates it. After the
            ' field is set to Nothing, members such as Count throw NullReferenceException.
            Clear()
            categories = Nothing
            _model = Nothing
            disposed = True
        End Sub

        ''' <summary>
        ''' Gets if this object is already finalized.
        ''' </summary>
        ''' <remarks>
        ''' If this property is <b>True</b> (<i>true</i> in C#),
        ''' you shouldn't call any of its methods or read/write
        ''' any of its properties.
        ''' </remarks>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return disposed
            End Get
        End Property
        Private disposed As Boolean

        Private Sub CheckDisposed()

            If Not IsDisposed Then Return
            Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub

#End Region

#Region " Fields "

        Private _model As Model
        Private categories As Dictionary(Of ClassificationKey, RowGroupCategory)

#End Region

        ''' <summary>
        ''' Used by the constructor and by Clear. Every call starts from an empty dictionary.
        ''' </summary>
        Private Sub Init()
            categories = New Dictionary(Of ClassificationKey, RowGroupCategory)
        End Sub

    End Class

End Namespace
