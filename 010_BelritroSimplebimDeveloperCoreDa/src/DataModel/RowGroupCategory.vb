Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

  ''' <summary>
  ''' <see cref="ClassificationBase">Classification</see> of a <see cref="RowGroupBase"/>.
  ''' </summary>
  ''' <remarks></remarks>
  <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
  Public Class RowGroupCategory
    Implements IDisposable
    '-----------------------------------------------------------------------------------------------
    Private _parent As ModelRowGroupCategoryCollection
    Private _classification As ClassificationBase
    Private _containsUniqueRows As Boolean
    Private _tablefilter As HashSet(Of Int32)
    Private _properties As RowGroupCategoryPropertyCollection
    '-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new <see cref="RowGroupCategory">RowGroupCategory</see>.
    ''' </summary>
    ''' <param name="classification">The initial value of the <see cref="Classification">Classification</see> property.</param>
    ''' <param name="parent">The parent of this <see cref="RowGroupCategory">RowGroupCategory</see>.</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal classification As ClassificationBase, ByVal parent As ModelRowGroupCategoryCollection)
      MyBase.New()
      Me._parent = parent
      Me._classification = classification
      Me._properties = New RowGroupCategoryPropertyCollection(Me)
      ' The filter starts empty, so a new category accepts rows from every table.
      Me._tablefilter = New HashSet(Of Int32)
      ' New categories start out allowing the same row in several manual groups.
      Me._containsUniqueRows = False
    End Sub
    '-----------------------------------------------------------------------------------------------
    Public ReadOnly Property Name As String
      Get
        Return Me._classification.Name
      End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="ClassificationBase">ClassificationBase</see>.
    ''' </summary>
    ''' <value>The <see cref="ClassificationBase">Classification</see>.</value>
    ''' <returns>The <see cref="ClassificationBase">Classification</see>.</returns>
    ''' <remarks>The <see cref="Classification">Classification</see> is assigned when the object is created and can be changed using <see cref="SetClassification">SetClassification</see>.</remarks>
    Public ReadOnly Property Classification As ClassificationBase
      Get
        Return Me._classification
      End Get
    End Property

    ''' <summary>
    ''' Assigns a <see cref="ClassificationBase">ClassificationBase</see> to this <see cref="RowGroupCategory"/>.
    ''' </summary>
    ''' <param name="item">The new <see cref="ClassificationBase">Classification</see>.</param>
    ''' <returns><paramref name="True"/> if succeeded, <paramref name="False"/> otherwise.</returns>
    ''' <remarks>Fails if <paramref name="item"/> is <c>Nothing</c>, equal to the current <see cref="ClassificationBase">Classification</see>, or already used by another <see cref="RowGroupCategory">RowGroupCategory</see> of the parent.</remarks>
    Public Function SetClassification(ByVal item As ClassificationBase) As Boolean
      If (item Is Nothing) Then Return False

      If item Is Me.Classification Then Return False 'unchanged

      ' This check comes before any change, so a rejected classification leaves both this object
      ' and the parent as they were.
      If Me._parent.Contains(item) Then Return False

      ' The parent entry is removed while _classification still holds the old value. After the
      ' assignment, AddVerbose registers this object under the new classification.
      Me._parent.Remove(Me.Classification)
      Me._classification = item
      Me._parent.AddVerbose(Me)

      Return True
    End Function
    '-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets a list of <see cref="RowGroupBase">RowGroupBase</see> for which the <see cref="RowGroupBase.Classification">Classification</see> is this <see cref="RowGroupCategory">RowGroupCategory</see>.
    ''' </summary>
    ''' <param name="includeChildClassifications">If <paramref name="True"/>, the <see cref="ClassificationBase.children">children</see> of the <see cref="RowGroupCategory.Classification">Classification</see> will be used as well.</param>
    ''' <returns>A list of qualifying <see cref="RowGroupBase">RowGroupBase</see> instances.</returns>
    ''' <remarks></remarks>
    Public Function GetGroups(ByVal includeChildClassifications As Boolean) As RowGroupReadOnlyCollection
      Return Me._parent.Model.Groups.GetGroupsByClassification(Me.Classification, includeChildClassifications)
    End Function
    '-----------------------------------------------------------------------------------------------
    Public ReadOnly Property Properties As RowGroupCategoryPropertyCollection
      Get
        Return Me._properties
      End Get
    End Property
    '-----------------------------------------------------------------------------------------------
    ''' <summary><c>True</c> if it is impossible for the <see cref="RowGroupCategory">RowGroupCategory</see> to contain the same <see cref="Row">Row</see> twice, <c>False</c> otherwise.</summary>
    ''' <returns>
    ''' <c>True</c> if it is impossible for the <see cref="RowGroupCategory">RowGroupCategory</see> to contain the same <see cref="Row">Row</see> instance twice,
    ''' <c>False</c> otherwise.
    ''' </returns>
    Public Property ContainsUniqueRows As Boolean
      Get
        Return Me._containsUniqueRows
      End Get
      Set(ByVal value As Boolean)
        ' Assigning the current value does nothing, so setting True again does not re-check for
        ' duplicates.
        If (Me._containsUniqueRows = value) Then Return

        ' Duplicates are removed before the flag is set. Setting False later does not restore the
        ' rows that were removed.
        If (value) Then Me.CheckForAndRemoveNonUniqueRows()

        Me._containsUniqueRows = value
      End Set
    End Property

    ''' <summary>
    ''' Only ManualRowGroup rows are ever removed. Rows in other group types are neither counted nor
    ''' removed. One key set spans all groups, so whichever manual group comes first in GetGroups
    ''' order keeps a row, and later groups lose it. Example: group A holds keys 1 and 2, group B
    ''' holds 2 and 3, so B loses 2.
    ''' </summary>
    Private Sub CheckForAndRemoveNonUniqueRows()
      Dim rows As List(Of Row) = Nothing
      Dim rowKeys = New HashSet(Of Int32)
      Dim groups = Me.GetGroups(True)

      For Each item As RowGroupBase In groups
        If (TypeOf item Is ManualRowGroup) Then
          ' A list that was passed to RemoveRows is never reused; a new one is made. An empty list
          ' from the previous group is kept.
          If rows Is Nothing OrElse rows.Count > 0 Then rows = New List(Of Row)

          For Each current As Row In item.LocalRows
            ' A key repeated inside one group is also removed, because each key is added to the
            ' set the first time it is seen.
            If (rowKeys.Contains(current.KeyValue)) Then
              rows.Add(current)
            Else
              rowKeys.Add(current.KeyValue)
            End If
          Next

          If rows.Count > 0 Then
            DirectCast(item, ManualRowGroup).RemoveRows(rows)
          End If
        End If
      Next
    End Sub
    '-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' <c>True</c> if the <see cref="Row">Row</see> objects accepted by the <see cref="RowGroup">RowGroup</see> are limited to a selected list of <see cref="Table">Table</see> objects, false otherwise.
    ''' </summary>
    ''' <value>
    ''' <c>True</c> if a filter by <see cref="Table">Table</see> is defined, <c>False</c> otherwise.
    ''' </value>
    ''' <returns>
    ''' <c>True</c> if a filter by <see cref="Table">Table</see> is defined, <c>False</c> otherwise.
    ''' </returns>
    Public ReadOnly Property HasTableFilter As Boolean
      Get
        Return Me._tablefilter.Count > 0
      End Get
    End Property

    ''' <summary>
    ''' Adds a <see cref="Table">Table</see> to the list of <see cref="Table">Table</see> objects from which
    ''' <see cref="Row">Row</see> objects may be assigned to this <see cref="RowGroupCategory">RowGroupCategory</see>.
    ''' </summary>
    ''' <param name="table"></param>
    ''' <returns><c>True</c> if the <paramref name="table"/> was added, <c>False</c> otherwise.</returns>
    ''' <remarks>
    ''' Nothing happens if the <paramref name="table"/> is already one of the <see cref="Table">Table</see> objects cleared to 
    ''' contribute <see cref="Row">Row</see> objects to this <see cref="RowGroupCategory">RowGroupCategory</see>.
    ''' </remarks>
    Public Function AddTableFilter(ByVal table As Table) As Boolean
      ' Only the table key is stored, not the Table object.
      If Me._tablefilter.Contains(table.KeyValue) Then Return False

      Me._tablefilter.Add(table.KeyValue)

      Return True
    End Function

    ''' <summary>
    ''' Removes a previously cleared <see cref="Table">Table</see>.
    ''' </summary>
    ''' <param name="table"></param>
    ''' <returns><c>True</c> if the <paramref name="table"/> was previously added using <see cref="AddTableFilter">AddTableFilter</see>.</returns>
    Public Function RemoveTableFilter(ByVal table As Table) As Boolean
      Return Me._tablefilter.Remove(table.KeyValue)
    End Function

    ''' <summary>
    ''' Returns <c>True</c> if the specified <paramref name="item"/> may be added to this <see cref="RowGroupBase">RowGroupCategory</see> based on the <see cref="Table">Table</see> filter, <c>False</c> otherwise.
    ''' </summary>
    ''' <param name="item">The <see cref="Row">Row</see> to check.</param>
    ''' <returns><para><c>True</c> if all conditions are matched, <c>False</c> otherwise.</para></returns>
    ''' <remarks><note type="note">This method does not take into account whether the <see cref="ContainsUniqueRows">ContainsUniqueRows</see> property is <c>True</c>, nor whether the <paramref name="item"/> is already contained in the <see cref="RowGroupCategory">RowGroupCategory</see> or not.</note></remarks>
    Public Function IsRowAllowed(ByVal item As Row) As Boolean
      ' An empty set means there is no filter and rows from every table are allowed. Removing the
      ' last table lifts the restriction entirely.
      If (Me._tablefilter.Count = 0) Then
        Return True
      Else
        Return Me._tablefilter.Contains(item.TableKeyValue)
      End If
    End Function

    ''' <summary>
    ''' Gets a list of <see cref="Table">Table</see> objects that contribute <see cref="Row">Row</see> objects to this <see cref="RowGroupCategory">RowGroupCategory</see>.
    ''' </summary>
    Public Function GetTableFilter() As TableReadOnlyCollection
      Dim list As TableCollection
      Dim table As Table
      table = Nothing
      list = New TableCollection

      For Each key In Me._tablefilter
        ' Keys that no longer resolve to a table in the model are skipped. They stay in the filter
        ' and are still written by Serialize.
        If (Me._parent.Model.Tables.TryGetTable(key, table)) Then
          list.Add(table)
        End If
      Next

      Return list.AsReadOnly()
    End Function

    '-----------------------------------------------------------------------------------------------
#Region "Serialization"

    ''' <summary>
    ''' Reads the <see cref="RowGroupCategory">RowGroupCategory</see> from a binary stream.
    ''' </summary>
    ''' <param name="parent">The collection containing this <see cref="RowGroupCategory">RowGroupCategory</see>.</param>
    ''' <param name="reader">The <see cref="StreamSectionReader">StreamSectionReader</see> to read from.</param>
    ''' <param name="merge"><para>True to merge the data into the <see cref="Model"/>.</para><para><c>False</c> to replace the <see cref="Model"/> with the data read.</para></param>
    ''' <remarks>When <paramref name="merge"/> is True, the keys read are translated to the keys of the <see cref="Cube"/>.</remarks>
    Friend Sub New(ByVal parent As ModelRowGroupCategoryCollection, ByVal reader As StreamSectionReader, ByVal merge As Boolean)
      MyBase.New()
      Me._parent = parent
      Me._properties = New RowGroupCategoryPropertyCollection(Me)
      Me._tablefilter = New HashSet(Of Int32)

      Dim cube As Cube = parent.Model.Cube
      ' The fields are read in the order Serialize writes them: classification key, unique flag,
      ' then the table filter and the properties, each preceded by a presence flag and a count.
      Dim classificationKey As Int32 = reader.ReadInt32()

      ' Stored classification keys are translated to this cube's keys before lookup (the cube re-keys
      ' the classifications it reads); table keys only when merging.
      classificationKey = cube.TranslateClassificationKey(classificationKey)

      Me._classification = cube.Classifications.Item(classificationKey)
      ' The field is set directly, so loading a True value does not run the duplicate removal.
      Me._containsUniqueRows = reader.ReadBoolean()

      If reader.ReadBoolean() Then
        Dim tablefilterLength As Int32 = reader.ReadInt32()

        ' A count of zero or less reads no keys.
        For i As Int32 = 1 To tablefilterLength
          Dim tableKey As Int32 = reader.ReadInt32()

          If merge Then tableKey = cube.MapTableKey(tableKey)

          Me._tablefilter.Add(tableKey)
        Next
      End If

      If reader.ReadBoolean() Then
        Dim propertyCount As Int32

        propertyCount = reader.ReadInt32()

        For count As Int32 = 1 To propertyCount
          ' Each definition reads itself with the same merge flag and cube, so its keys are
          ' translated in the same way.
          Dim props = New RowGroupPropertyDefinition(reader, merge, cube)

          Me.Properties.Add(props)
        Next
      End If
    End Sub
    ''' <summary>
    ''' Writes the <see cref="RowGroupCategory">RowGroupCategory</see> to a binary stream.
    ''' </summary>
    ''' <param name="writer">The <see cref="StreamSectionWriter">StreamSectionWriter</see> to write to.</param>
    ''' <remarks></remarks>
    Friend Sub Serialize(ByVal writer As StreamSectionWriter)
      writer.WriteInt32(Me._classification.GetKey)
      writer.WriteBoolean(Me._containsUniqueRows)

      ' An empty filter is written as a single False with no count, which the reader treats as no
      ' filter.
      If Me._tablefilter.Count = 0 Then
        writer.WriteBoolean(False)
      Else
        writer.WriteBoolean(True)
        writer.WriteInt32(Me._tablefilter.Count)

        For Each item In Me._tablefilter
          writer.WriteInt32(item)
        Next
      End If

      If (Me._properties.Count = 0) Then
        writer.WriteBoolean(False)
      Else
        writer.WriteBoolean(True)
        writer.WriteInt32(Me._properties.Count)

        For Each item As RowGroupPropertyDefinition In Me._properties
          item.Serialize(writer)
        Next
      End If
    End Sub
#End Region

    '-----------------------------------------------------------------------------------------------
#Region "IDisposable Support"

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue As String
      Get
        Try
          ' After disposal Classification is Nothing, so the exception is caught and its message
          ' is shown. This keeps the debugger display from throwing.
          Return Me.Classification.ToString
        Catch ex As Exception
          Return ex.Message
        End Try
      End Get
    End Property

    Private _disposed As Boolean

    ''' <summary>
    ''' <c>True</c> if the <see cref="RowGroupCategory">RowGroupCategory</see> is disposed, <c>false</c> otherwise.
    ''' </summary>
    ''' <value>
    ''' <c>True</c> if the <see cref="RowGroupCategory">RowGroupCategory</see> is disposed, <c>false</c> otherwise.
    ''' </value>
    ''' <returns>
    ''' <c>True</c> if the <see cref="RowGroupCategory">RowGroupCategory</see> is disposed, <c>false</c> otherwise.
    ''' </returns>
    Public ReadOnly Property IsDisposed As Boolean
      Get
        Return _disposed
      End Get
    End Property

    ''' <summary>
    ''' Marks the <see cref="RowGroupCategory">RowGroupCategory</see> as disposed if
    ''' it is not marked as such already, without removing it from its parent.
    ''' </summary>
    Friend Sub DisposeFromParent()
      ' The parent calls this while it handles the removal itself, so the object is not removed
      ' from the parent here. A second call does nothing.
      If Not (Me.IsDisposed) Then
        Dim owner As Model = Me._parent.Model
        Me.ReleaseReferences()
        Me._disposed = True
        RaiseEvent Disposed(owner, EventArgs.Empty)
      End If
    End Sub

    ''' <summary>
    ''' Removes the <see cref="RowGroupCategory">RowGroupCategory</see> from its parent and marks it as disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      If (Me.IsDisposed) Then Return

      ' This must run before ReleaseReferences, which sets both _parent and _classification to
      ' Nothing.
      Me._parent.Remove(Me._classification)
      Dim owner As Model = Me._parent.Model
      Me.ReleaseReferences()
      Me._disposed = True
      RaiseEvent Disposed(owner, EventArgs.Empty)
    End Sub

    Private Sub ReleaseReferences()
      Me._classification = Nothing
      Me._properties.DisposeAll()
      Me._parent = Nothing
    End Sub

    Private Sub CheckDisposed()
      If (Me.IsDisposed) Then
        Throw New ObjectDisposedException(Me.GetType().FullName)
      End If
    End Sub

    Public Event Disposed(ByVal sender As Model, ByVal e As EventArgs)
#End Region
    '-----------------------------------------------------------------------------------------------
  End Class

End Namespace
