' Holds and edits the cells of one row and checks each new value against the column it targets. A
' typed Add call runs PreCheckAddCell (disposal check and column lookup), then checks the column
' type and the single/list aggregation, builds a Cell and hands it to ApplyCell, which stores it
' through AddCell and raises the model's cell-changed event. AddUnsafe skips every check and goes
' through AppendCell, which raises no event. The stream-reading Add reads a type tag and routes
' the payload to the matching typed Add. Reference cells also keep the model's back-reference
' bookkeeping current. After SetDisposed, members that call CheckDisposed throw.
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization


Namespace DataModel

Partial Public MustInherit Class RowCellCollection
  Implements IEnumerable(Of Cell)

#Region "Lifetime"

  ''' <summary>
  ''' Binds the collection to its row and caches the row's model, which ApplyCell, Remove and the
  ''' string builders use on every call.
  ''' </summary>
  Friend Sub New(ByVal parent As Row)
    Me._parent = parent
    ' DirectCast throws InvalidCastException here if the table's model is not the concrete Model
    ' type, so a collection cannot exist without the event and reference API used below.
    Me._model = DirectCast(Me._parent.Table.Model, Model)
  End Sub
#End Region


#Region "Properties"
  ''' <summary>
  ''' Returns Nothing after SetDisposed or DisposeAll, so members that read it need CheckDisposed to
  ''' run before they touch Parent.
  ''' </summary>
  Protected ReadOnly Property Parent As Row
    Get
      Return Me._parent
    End Get
  End Property

#Region "GetReference"
  ''' <summary>
  ''' Looks up a column by key value in the parent table and returns it only when it exists and is a
  ''' ReferencedBy column; for a missing column or any other column type it returns Nothing and does
  ''' not throw.
  ''' </summary>
  Protected Function GetReferencedByColumn(ByVal columnKeyValue As Integer) As ColumnBase
    Dim column As ColumnBase
    column = Me.Parent.Table.Columns.GetByKeyValue(columnKeyValue)
    If column IsNot Nothing AndAlso column.ColumnType = ColumnType.ReferencedBy Then
      'here i am with a good referencedby column
      Return column
    Else
      Return Nothing
    End If

  End Function

  ''' <summary>
  ''' Shared first step of every checked Add: it makes sure the collection is alive and that the key
  ''' names a column of this row's table. It throws ArgumentException, with the table name in the
  ''' message, when the column is unknown. Overridable so derived collections can add their own
  ''' preconditions.
  ''' </summary>
  Protected Overridable Function PreCheckAddCell(ByVal columnKeyValue As Integer) As ColumnBase
    Dim column As ColumnBase
    column = Nothing
    ' The disposal check comes first because SetDisposed clears _parent, and the lookup below
    ' would otherwise fail on a null Parent rather than with ObjectDisposedException.
    Me.CheckDisposed()
    If Not Me.Parent.Table.LookupColumn(columnKeyValue, column) Then
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(16904), Me.Parent.Table.Name))
    End If
    Return column
  End Function

#End Region

#Region "Item"


  ''' <summary>
  ''' Resolves the string identity key to a column of the parent table, then defers to the column
  ''' overload, which handles a column that does not resolve.
  ''' </summary>
  Public Default ReadOnly Property Item(ByVal columnIdentityKey As String) As Cell
    Get
      Me.CheckDisposed()
      Dim column As ColumnBase = Me.Parent.Table.Columns.Item(columnIdentityKey)
      Return Me.Item(column)
    End Get
  End Property

  ''' <summary>
  ''' Same route as the string overload, keyed by IdentityKey.
  ''' </summary>
  Public Default ReadOnly Property Item(ByVal columnIdentityKey As IdentityKey) As Cell
    Get
      Me.CheckDisposed()
      Dim column As ColumnBase = Me.Parent.Table.Columns.Item(columnIdentityKey)
      Return Me.Item(column)
    End Get
  End Property

  ''' <summary>
  ''' For a Nothing column it returns a new Cell built only from the row, so callers always get an
  ''' object back rather than a null.
  ''' </summary>
  Public Default ReadOnly Property Item(ByVal column As ColumnBase) As Cell
    Get
      Me.CheckDisposed()
      If column Is Nothing Then
        Return New Cell(Me.Parent)
      Else
        ' Reads the cell through the column-key overload defined in another part of this class.
        Return Me.Item(column.Key)
      End If
    End Get
  End Property

  ''' <summary>
  ''' A CellKey that belongs to another row gives an empty Cell for this row and never a cell from
  ''' another row. For example, a key with row 7 asked of row 3's collection falls into the branch
  ''' below.
  ''' </summary>
  Public Default ReadOnly Property Item(ByVal key As CellKey) As Cell
    Get
      Me.CheckDisposed()
      If Not Me.Parent.Key = key.RowKey Then
        Return New Cell(Me.Parent)
      End If
      Return Me.Item(key.ColumnKey)
    End Get
  End Property
#End Region

#Region "Contains"
  ''' <summary>
  ''' Matches a CellKey only when its row part equals this row's key. A key for another row gives
  ''' False without looking at the column.
  ''' </summary>
  Public ReadOnly Property Contains(ByVal key As CellKey) As Boolean
    Get
      Me.CheckDisposed()
      If Not Me.Parent.Key = key.RowKey Then
        Return False
      End If
      Return Me.Contains(key.ColumnKey)
    End Get
  End Property
#End Region

#End Region

#Region "Add"

  ''' <summary>
  ''' Stores a validated cell and reports the change. When events are reported, the old cell is read
  ''' before AddCell runs, so the event carries the previous and new values together.
  ''' </summary>
  Private Sub ApplyCell(ByVal item As Cell)
    Dim oldCell As Cell

    oldCell = Nothing
    ' Events are reported when the model is not suspended, or when it is suspended but collecting.
    ' Only suspended-and-not-collecting skips both the old-cell lookup and the event, and then
    ' oldCell stays Nothing.
    If Not Me._model.IsSuspendedEvents OrElse Me._model.IsCollectingEvents Then
      oldCell = Me.Item(item.Column)
    End If

    ' From here the new cell is what Item returns for this column, which is why the old cell has
    ' to be read first.
    Me.AddCell(item)

    If Not Me._model.IsSuspendedEvents OrElse Me._model.IsCollectingEvents Then
      ' Passes the old and new cells so listeners can compare the values before and after.
      Me._model.OnCellValueChanged(New CellValueChangeEventArgs(oldCell, item))
    End If
  End Sub

  ''' <summary>
  ''' Stores the cell without reading the old value or raising any event; all AddUnsafe overloads
  ''' use it.
  ''' </summary>
  Private Sub AppendCell(ByVal item As Cell)
    Me.AddCell(item)
  End Sub

  ''' <summary>
  ''' Same as the overload below with no type name, so no type name is set on the new cell.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As CellValueBase) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Routes a boxed value to its typed overload by runtime type, so the same column-type and
  ''' aggregation checks apply. Scalar wrappers are unwrapped to their primitive Value, while list,
  ''' measure, reference and binary values go on as objects.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As CellValueBase, ByVal typeName As String) As Cell
    Me.CheckDisposed()
    ' Each branch casts only after its TypeOf test has passed, so a DirectCast here cannot fail.
    If TypeOf value Is StringValue Then
      Return Me.Add(key, DirectCast(value, StringValue).Value, typeName)
    ElseIf TypeOf value Is StringValueList Then
      Return Me.Add(key, DirectCast(value, StringValueList), typeName)
    ElseIf TypeOf value Is DoubleValue Then
      Return Me.Add(key, DirectCast(value, DoubleValue).Value, typeName)
    ElseIf TypeOf value Is DoubleValueList Then
      Return Me.Add(key, DirectCast(value, DoubleValueList), typeName)
    ElseIf TypeOf value Is IntegerValue Then
      Return Me.Add(key, DirectCast(value, IntegerValue).Value, typeName)
    ElseIf TypeOf value Is IntegerValueList Then
      Return Me.Add(key, DirectCast(value, IntegerValueList), typeName)
    ElseIf TypeOf value Is MeasureValue Then
      Return Me.Add(key, DirectCast(value, MeasureValue), typeName)
    ElseIf TypeOf value Is MeasureValueList Then
      Return Me.Add(key, DirectCast(value, MeasureValueList), typeName)
    ElseIf TypeOf value Is LogicalValue Then
      Return Me.Add(key, DirectCast(value, LogicalValue).Value, typeName)
    ElseIf TypeOf value Is LogicalValueList Then
      Return Me.Add(key, DirectCast(value, LogicalValueList), typeName)
    ElseIf TypeOf value Is BooleanValue Then
      Return Me.Add(key, DirectCast(value, BooleanValue).Value, typeName)
    ElseIf TypeOf value Is BooleanValueList Then
      Return Me.Add(key, DirectCast(value, BooleanValueList), typeName)
    ElseIf TypeOf value Is ReferenceValue Then
      Return Me.Add(key, DirectCast(value, ReferenceValue), typeName)
    ElseIf TypeOf value Is ReferenceValueList Then
      Return Me.Add(key, DirectCast(value, ReferenceValueList), typeName)
    ElseIf TypeOf value Is BinaryValue Then
      Return Me.Add(key, DirectCast(value, BinaryValue), typeName)
    End If
    ' Any other value type, and a Nothing value, matches no branch: the method returns Nothing and
    ' adds no cell.
    Return Nothing
  End Function

  ''' <summary>
  ''' Chooses between a real value and a status marker. Only Available carries a value. Any other
  ''' status goes to the status overload, which would throw if it were given Available, but this
  ''' branch never passes that.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal item As CellData) As Cell
    Dim cell As Cell
    Me.CheckDisposed()
    Select Case item.Status
      Case CellStatus.Available
        cell = Me.Add(key, item.Value, item.TypeName)
      Case Else
        cell = Me.Add(key, item.Status, item.TypeName)
    End Select
    Return cell
  End Function

#Region "TypeSafe Cell Add"
  Public Function Add(ByVal key As ColumnKey, ByVal value As ChunkedByteArray) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Binary cells accept only a Binary column with Single aggregation; unlike most scalar types, a
  ''' Mixed column is not accepted here.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As ChunkedByteArray, ByVal typeName As String) As Cell
    Dim cellValue As BinaryValue
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing
    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Binary Then
      If column.AggregationType = AggregationType.Single Then
        cellValue = New BinaryValue(value)
      Else
        ' The message includes the column's aggregation, so a binary value aimed at a list column
        ' says which aggregation was found.
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(17224), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(17066), column.ColumnType))
    End If

    cell = New Cell(cellValue, Me.Parent, column)
    ' An empty or Nothing type name leaves the cell's type name as the constructor set it; only a
    ' non-empty name is applied.
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As Boolean) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Accepts a Boolean or Mixed column with Single aggregation; any other column type or a list
  ''' column throws ArgumentException before a cell is built.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As Boolean, ByVal typeName As String) As Cell
    Dim cellValue As BooleanValue
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing
    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Boolean Or column.ColumnType = ColumnType.Mixed Then
      If column.AggregationType = AggregationType.Single Then
        cellValue = New BooleanValue(value)
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(17576), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(17394), column.ColumnType))
    End If

    cell = New Cell(cellValue, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    Return cell
  End Function

  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Boolean) As Cell
    Return Me.AddUnsafe(column, value, Nothing)
  End Function
  ''' <summary>
  ''' Builds and stores a Boolean cell for a column the caller already holds. It checks neither
  ''' disposal, column type nor aggregation, and raises no change event.
  ''' </summary>
  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Boolean, ByVal typeName As String) As Cell
    Dim cellValue As BooleanValue
    Dim cell As Cell

    cellValue = New BooleanValue(value)
    cell = New Cell(cellValue, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.AppendCell(cell)

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As BooleanValueList) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' The null check runs before the column lookup, so a Nothing list fails with ArgumentException
  ''' even for an unknown column.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As BooleanValueList, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing
    If value Is Nothing Then Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(17746))

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Boolean Or column.ColumnType = ColumnType.Mixed Then
      ' The empty Then branch is the accepted case: only a List column lets execution reach the
      ' cell construction below.
      If column.AggregationType = AggregationType.List Then
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(18110), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(17898), column.ColumnType))
    End If

    ' The caller's list object is handed to the Cell as given, without Clone, unlike the
    ' reference-list overload.
    cell = New Cell(value, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    Return cell
  End Function

  ''' <summary>
  ''' CheckDisposed also runs again inside PreCheckAddCell when the overload below is called.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As Double) As Cell
    Me.CheckDisposed()
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Accepts a Double or Mixed column with Single aggregation. For example, adding 2.5 to an
  ''' Integer column throws, because the type check does not convert between numeric types.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As Double, ByVal typeName As String) As Cell
    Dim cellValue As DoubleValue
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing
    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Double Or column.ColumnType = ColumnType.Mixed Then
      If column.AggregationType = AggregationType.Single Then
        cellValue = New DoubleValue(value)
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(18450), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(18272), column.ColumnType))
    End If

    cell = New Cell(cellValue, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    Return cell
  End Function

  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Double) As Cell
    Return Me.AddUnsafe(column, value, Nothing)
  End Function
  ''' <summary>
  ''' Stores a Double cell for a column the caller already holds, with no checks and no event.
  ''' </summary>
  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Double, ByVal typeName As String) As Cell
    Dim cellValue As DoubleValue
    Dim cell As Cell

    cellValue = New DoubleValue(value)
    cell = New Cell(cellValue, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.AppendCell(cell)

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As DoubleValueList) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Needs a non-Nothing list and a Double or Mixed column with List aggregation.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As DoubleValueList, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing

    If value Is Nothing Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(18620))
    End If

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Double Or column.ColumnType = ColumnType.Mixed Then
      If column.AggregationType = AggregationType.List Then
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(18980), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(18772), column.ColumnType))
    End If

    cell = New Cell(value, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As Integer) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Accepts an Integer or Mixed column with Single aggregation; a Double column throws.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As Integer, ByVal typeName As String) As Cell
    Dim cellValue As IntegerValue
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing
    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Integer Or column.ColumnType = ColumnType.Mixed Then
      If column.AggregationType = AggregationType.Single Then
        cellValue = New IntegerValue(value)
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(19324), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(19142), column.ColumnType))
    End If

    cell = New Cell(cellValue, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    Return cell
  End Function

  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Integer) As Cell
    Return Me.AddUnsafe(column, value, Nothing)
  End Function
  ''' <summary>
  ''' Stores an Integer cell with no column checks and no event.
  ''' </summary>
  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Integer, ByVal typeName As String) As Cell
    Dim cellValue As IntegerValue
    Dim cell As Cell

    cellValue = New IntegerValue(value)
    cell = New Cell(cellValue, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.AppendCell(cell)

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As IntegerValueList) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Needs a non-Nothing list and an Integer or Mixed column with List aggregation.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As IntegerValueList, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing

    If value Is Nothing Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(19494))
    End If

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Integer Or column.ColumnType = ColumnType.Mixed Then
      If column.AggregationType = AggregationType.List Then
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(19858), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(19646), column.ColumnType))
    End If

    cell = New Cell(value, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    Return cell
  End Function

  ''' <summary>
  ''' String.Empty and Nothing are treated alike below, because both fail the IsNullOrEmpty test, so
  ''' no type name is set.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As LogicalType) As Cell
    Return Me.Add(key, value, String.Empty)
  End Function
  ''' <summary>
  ''' Accepts a Logical or Mixed column with Single aggregation and wraps the enum in a
  ''' LogicalValue.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As LogicalType, ByVal typeName As String) As Cell
    Dim cellValue As LogicalValue
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing
    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Logical Or column.ColumnType = ColumnType.Mixed Then
      If column.AggregationType = AggregationType.Single Then
        cellValue = New LogicalValue(value)
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(20202), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(20020), column.ColumnType))
    End If

    cell = New Cell(cellValue, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    Return cell

  End Function

  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As LogicalType) As Cell
    Return Me.AddUnsafe(column, value, String.Empty)
  End Function
  ''' <summary>
  ''' Stores a Logical cell with no column checks and no event.
  ''' </summary>
  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As LogicalType, ByVal typeName As String) As Cell
    Dim cellValue As LogicalValue
    Dim cell As Cell

    cellValue = New LogicalValue(value)
    cell = New Cell(cellValue, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.AppendCell(cell)

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As LogicalValueList) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Needs a non-Nothing list and a Logical or Mixed column with List aggregation.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As LogicalValueList, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing

    If value Is Nothing Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(20372))
    End If

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Logical Or column.ColumnType = ColumnType.Mixed Then
      If column.AggregationType = AggregationType.List Then
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(20736), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(20524), column.ColumnType))
    End If

    cell = New Cell(value, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As MeasureValue) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Measure values need a MeasureValue column; a Mixed column throws here. The given MeasureValue
  ''' object becomes the cell's value.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As MeasureValue, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing

    If value Is Nothing Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(20898))
    End If

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.MeasureValue Then
      If column.AggregationType = AggregationType.Single Then
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(21224), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(21050), column.ColumnType))
    End If

    cell = New Cell(value, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)
    Return cell
  End Function

  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As MeasureValue) As Cell
    Return Me.AddUnsafe(column, value, Nothing)
  End Function
  ''' <summary>
  ''' Stores the given MeasureValue with no checks and no event, and does not reject a Nothing
  ''' value.
  ''' </summary>
  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As MeasureValue, ByVal typeName As String) As Cell
    Dim cell As Cell

    cell = New Cell(value, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then
      cell.SetTypeName(typeName)
    End If
    Me.AppendCell(cell)

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As MeasureValueList) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Needs a non-Nothing list and a MeasureValue column with List aggregation.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As MeasureValueList, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing

    If value Is Nothing Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(21394))
    End If

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.MeasureValue Then
      If column.AggregationType = AggregationType.List Then
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(21752), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(21546), column.ColumnType))
    End If

    cell = New Cell(value, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)
    Return cell

  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As ReferenceValue) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Stores a single reference, then records it in the model's back-reference bookkeeping so the
  ''' target row knows it is referenced from this table, column and row.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As ReferenceValue, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell
    Dim referencedTable As Table

    column = Nothing
    referencedTable = Nothing

    If value Is Nothing Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(21914))
    End If

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Reference Then
      If column.AggregationType = AggregationType.Single Then
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(22248), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(22066), column.ColumnType))
    End If

    cell = New Cell(value, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    ' Runs after ApplyCell, so the cell is stored before the reference is recorded.
    ' CleanupReferencedByInternal removes the entry with RemoveCubeRowReferenceColumn, using the
    ' same argument order.
    DirectCast(Me.Parent.Model, Model).AddCubeRowReferenceColumn(value.GetTableIndex(), value.GetRowIndex(), Me.Parent.Table.GetKeyValue(), column.GetKeyValue(), Me.Parent.GetKeyValue(), referencedTable)

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As ReferenceValueList) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Stores a list of references on a List-aggregated Reference column and registers every entry so
  ''' the target rows know about it.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As ReferenceValueList, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim refValue As ReferenceValueList
    Dim cell As Cell

    column = Nothing

    If value Is Nothing Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(22418))
    End If

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.Reference Then
      If column.AggregationType = AggregationType.List Then
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(22784), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(22570), column.ColumnType))
    End If

    ' The stored cell works on the Clone result, not on the caller's list instance, and that
    ' object is what gets the owner and the registration.
    refValue = DirectCast(value.Clone(), ReferenceValueList)
    ' The owner row and column are set before RegisterReferences, which runs on this same object.
    refValue.SetOwner(Me.Parent, column)
    cell = New Cell(refValue, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)

    ' An empty list skips registration. The count is read from the caller's list, on the
    ' assumption that it matches the clone.
    If value.Count > 0 Then
      refValue.RegisterReferences()
    End If

    Return cell
  End Function

  Public Function Add(ByVal key As ColumnKey, ByVal value As String) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Adds a string to a String or Mixed single-value column. If the current cell already holds an
  ''' equal string, it keeps that cell, updates only its type name, and raises no event.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As String, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell
    Dim lookupCell As Cell
    Dim newValue As StringValue

    column = Nothing

    If value Is Nothing Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(22946))
    End If

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.String Or column.ColumnType = ColumnType.Mixed Then
      If column.AggregationType = AggregationType.Single Then
        ' Reads the existing cell through the integer-key overload so its value can be compared
        ' before anything is replaced.
        lookupCell = Me.Item(column.GetKeyValue())
        ' For example, if the cell holds "Wall" and "Wall" is added again, this branch returns the
        ' existing cell. Adding "Door" skips the branch and builds a new cell.
        If lookupCell.Status = CellStatus.Available AndAlso TypeOf lookupCell.Value Is StringValue AndAlso DirectCast(lookupCell.Value, StringValue).Value = value Then
          ' On this reuse path a missing type name clears any earlier one to String.Empty, while
          ' the new-cell path below leaves it unset.
          If String.IsNullOrEmpty(typeName) Then
            lookupCell.SetTypeName(String.Empty)
          Else
            lookupCell.SetTypeName(typeName)
          End If
          Return lookupCell
        End If
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(23276), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(23098), column.ColumnType))
    End If

    ' The cell is created first, with no value, because the cube's value builder takes the cell
    ' when it creates the StringValue.
    cell = New Cell(Me.Parent, column)
    ' String values come from the cube's cell value builder rather than a plain constructor, so
    ' every string cell in the cube is made through the same provider.
    newValue = DirectCast(Me._model.Cube, Cube).GetCellBuilderProvider().GetCellValueBuilder().CreateStringValue(cell, value)
    cell.SetValue(CType(newValue, CellValueBase))

    If Not String.IsNullOrEmpty(typeName) Then
      cell.SetTypeName(typeName)
    End If
    Me.ApplyCell(cell)

    Return cell
  End Function

  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As String) As Cell
    Return Me.AddUnsafe(column, value, Nothing)
  End Function
  ''' <summary>
  ''' Builds the string value through the cube's builder just like the checked overload, but with no
  ''' column checks, no reuse of an equal value, and no event.
  ''' </summary>
  Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As String, ByVal typeName As String) As Cell
    Dim cell As Cell
    Dim newValue As StringValue

    cell = New Cell(Me.Parent, column)
    newValue = DirectCast(Me._model.Cube, Cube).GetCellBuilderProvider().GetCellValueBuilder().CreateStringValue(cell, value)
    cell.SetValue(CType(newValue, CellValueBase))
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.AppendCell(cell)

    Return cell
  End Function

  ''' <summary>
  ''' Sets a String cell from a builder index instead of text. It accepts only a String column (not
  ''' Mixed) with Single aggregation, and sets no type name.
  ''' </summary>
  Public Function AddStringCellWithIndex(ByVal key As ColumnKey, ByVal index As Integer) As Cell
    Dim column As ColumnBase
    Dim lookupCell As Cell
    Dim returnCell As Cell
    Dim newValue As StringValue

    column = Nothing
    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.String Then
      If column.AggregationType = AggregationType.Single Then
        lookupCell = Me.Item(column.GetKeyValue())
        ' If the current cell already holds a string with the same Index, it is returned as is,
        ' with no event.
        If lookupCell.Status = CellStatus.Available AndAlso DirectCast(lookupCell.Value, StringValue).Index = index Then
          Return lookupCell
        End If
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(23626), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(23446), column.ColumnType))
    End If

    returnCell = New Cell(Me.Parent, column)
    newValue = DirectCast(Me._model.Cube, Cube).GetCellBuilderProvider().GetCellValueBuilder().CreateStringValueFromIndex(returnCell, index)
    ' When the builder cannot make a value for the index, the method returns Nothing and leaves
    ' the row unchanged.
    If newValue Is Nothing Then
      Return Nothing
    End If

    returnCell.SetValue(CType(newValue, CellValueBase))
    Me.ApplyCell(returnCell)
    Return returnCell
  End Function
#End Region

  Public Function Add(ByVal key As ColumnKey, ByVal value As StringValueList) As Cell
    Return Me.Add(key, value, Nothing)
  End Function
  ''' <summary>
  ''' Needs a non-Nothing list and a String or Mixed column with List aggregation.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal value As StringValueList, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing

    If value Is Nothing Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(23796))
    End If

    column = Me.PreCheckAddCell(key.Value)

    If column.ColumnType = ColumnType.String Or column.ColumnType = ColumnType.Mixed Then
      If column.AggregationType = AggregationType.List Then
      Else
        Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(24156), column.AggregationType.ToString))
      End If
    Else
      Throw New System.ArgumentException(String.Format(BranchGuard.MessageCatalog.GetString(23948), column.ColumnType))
    End If

    cell = New Cell(value, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
    Me.ApplyCell(cell)
    Return cell

  End Function

  ''' <summary>
  ''' Marks a cell with a status instead of a value, through the integer-key overload.
  ''' </summary>
  Public Function Add(ByVal key As ColumnKey, ByVal status As CellStatus) As Cell
    Return Me.Add(key.Value, status, Nothing)
  End Function
  Public Function Add(ByVal key As ColumnKey, ByVal status As CellStatus, ByVal typeName As String) As Cell
    Return Me.Add(key.Value, status, typeName)
  End Function
  ''' <summary>
  ''' Checks the column, then stores a cell that carries only a status and an optional type name.
  ''' </summary>
  Friend Function Add(ByVal columnKeyValue As Integer, ByVal status As CellStatus, ByVal typeName As String) As Cell
    Dim column As ColumnBase
    Dim cell As Cell

    column = Nothing
    column = Me.PreCheckAddCell(columnKeyValue)

    ' Available means the cell holds a value, so it cannot be set without one. For example,
    ' passing CellStatus.Available throws ArgumentException after the column check.
    If status = CellStatus.Available Then
      Throw New System.ArgumentException(BranchGuard.MessageCatalog.GetString(24318))
    End If

    cell = New Cell(status, Me.Parent, column)
    If Not String.IsNullOrEmpty(typeName) Then
      cell.SetTypeName(typeName)
    End If

    Me.ApplyCell(cell)
    Return cell
  End Function

  ''' <summary>
  ''' Reads one serialized cell and stores it with the typed Add that matches its tag. Those
  ''' overloads apply the usual column and aggregation checks, so a tag that does not fit the column
  ''' throws. For unsupported tags it returns Nothing.
  ''' </summary>
  Friend Function Add(ByVal reader As StreamSectionReader, ByVal columnKeyValue As Integer, ByVal mapToCube As Boolean, ByVal validateReferences As Boolean, ByVal ignoreInvalidReferences As Boolean, ByVal typeName As String) As Cell
    Dim key As ColumnKey
    Dim tag As CellTags.CellTag
    Dim count As Integer
    Dim item As Integer
    Dim tableKeyValue As Integer
    Dim rowKeyValue As Integer
    Dim referencedIndex As ReferenceValue
    Dim cube As Cube

    key = New ColumnKey(columnKeyValue)
    ' One byte selects the layout: scalars follow at once, lists start with an Int32 count, and a
    ' reference is two Int32 values, the table key and the row key.
    tag = CType(reader.ReadByte(), CellTags.CellTag)

    Select Case tag
      Case CellTags.CellTag.Integer
        Return Me.Add(key, reader.ReadInt32(), typeName)
      Case CellTags.CellTag.IntegerList
        Dim integerValues As IntegerValueList
        ' Read the count
        count = reader.ReadInt32()
        integerValues = New IntegerValueList()
        ' A stored count of 0 runs the loop zero times and gives an empty list, which is still
        ' added as a cell.
        For item = 1 To count
          integerValues.AddItem(reader.ReadInt32())
        Next
        Return Me.Add(key, integerValues, typeName)
      Case CellTags.CellTag.Double
        Return Me.Add(key, reader.ReadDouble(), typeName)
      Case CellTags.CellTag.DoubleList
        Dim doubleValues As DoubleValueList
        ' Read the count
        count = reader.ReadInt32()
        doubleValues = New DoubleValueList()
        For item = 1 To count
          doubleValues.AddItem(reader.ReadDouble())
        Next
        Return Me.Add(key, doubleValues, typeName)
      Case CellTags.CellTag.Measure
        ' A Measure is stored as a single Double.
        Dim measureValue As New MeasureValue(reader.ReadDouble())
        Return Me.Add(key, measureValue, typeName)
      Case CellTags.CellTag.ReferenceList
        Dim referenceValues As ReferenceValueList
        If mapToCube Then
          cube = DirectCast(Me.Parent.Table.Cube, Cube)
        Else
          cube = Nothing
        End If
        ' Read the count
        count = reader.ReadInt32()
        ' The list is sized for count entries, but entries that TryRestoreReference rejects are
        ' dropped, so the stored list can be shorter. For example, 3 stored references with one
        ' missing row give a 2-entry list when invalid references are ignored.
        referenceValues = New ReferenceValueList(count)
        For item = 1 To count
          tableKeyValue = reader.ReadInt32()
          rowKeyValue = reader.ReadInt32()
          referencedIndex = Nothing
          If Me.TryRestoreReference(tableKeyValue, rowKeyValue, mapToCube, validateReferences, ignoreInvalidReferences, referencedIndex) Then
            referenceValues.Add(referencedIndex)
          End If
        Next
        Return Me.Add(key, referenceValues, typeName)
      Case CellTags.CellTag.BooleanList
        Dim booleanValues As BooleanValueList
        ' Read the count
        count = reader.ReadInt32()
        booleanValues = New BooleanValueList()
        For item = 1 To count
          booleanValues.AddItem(reader.ReadBoolean())
        Next
        Return Me.Add(key, booleanValues, typeName)
      Case CellTags.CellTag.String
        Return Me.Add(key, reader.ReadString(), typeName)
      Case CellTags.CellTag.StringList
        Dim stringValues As StringValueList
        ' Read the count
        count = reader.ReadInt32()
        stringValues = New StringValueList()
        For item = 1 To count
          stringValues.AddItem(reader.ReadString())
        Next
        Return Me.Add(key, stringValues, typeName)
      Case CellTags.CellTag.Boolean
        Return Me.Add(key, reader.ReadBoolean(), typeName)
      Case CellTags.CellTag.Binary
        Dim binaryData As New ChunkedByteArray(reader)
        Return Me.Add(key, binaryData, typeName)
      Case CellTags.CellTag.Reference
        tableKeyValue = reader.ReadInt32()
        rowKeyValue = reader.ReadInt32()
        referencedIndex = Nothing
        ' The reference cell is added only if the stored keys resolve. Otherwise the method
        ' returns Nothing and no cell is stored for the column.
        If Me.TryRestoreReference(tableKeyValue, rowKeyValue, mapToCube, validateReferences, ignoreInvalidReferences, referencedIndex) Then
          Return Me.Add(key, referencedIndex, typeName)
        End If
        Return Nothing
      Case CellTags.CellTag.Logical
        ' A Logical value is stored as an Int32 and cast back to the LogicalType enum.
        Return Me.Add(key, CType(reader.ReadInt32(), LogicalType), typeName)
      Case CellTags.CellTag.LogicalList
        Dim logicalValues As LogicalValueList
        Dim logicalValue As LogicalValue
        ' Read the count
        count = reader.ReadInt32()
        logicalValues = New LogicalValueList()
        For item = 1 To count
          logicalValue = New LogicalValue(CType(reader.ReadInt32(), LogicalType))
          logicalValues.AddItem(logicalValue)
        Next
        Return Me.Add(key, logicalValues, typeName)
      Case CellTags.CellTag.MeasureList
        Dim measureValues As MeasureValueList
        Dim measureItem As MeasureValue
        ' Read the count
        count = reader.ReadInt32()
        measureValues = New MeasureValueList()
        For item = 1 To count
          measureItem = New MeasureValue(reader.ReadDouble())
          measureValues.AddItem(measureItem)
        Next
        Return Me.Add(key, measureValues, typeName)
      ' No payload is read for these tags, so only the tag byte is consumed.
      Case CellTags.CellTag.DateTime, CellTags.CellTag.DateTimeList, CellTags.CellTag.Object, CellTags.CellTag.ObjectList
        Return Nothing
      Case Else
        Return Nothing
    End Select
  End Function

  ''' <summary>
  ''' Turns a stored table key and row key into a ReferenceValue. With mapToCube the keys become
  ''' cube indexes; without it, the keys are used as indexes. When validation is on, a key that does
  ''' not resolve throws unless ignoreInvalidReferences is set, in which case it reports a warning
  ''' and yields False.
  ''' </summary>
  Private Function TryRestoreReference(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer, ByVal mapToCube As Boolean, ByVal validateReferences As Boolean, ByVal ignoreInvalidReferences As Boolean, ByRef referencedIndex As ReferenceValue) As Boolean
    Dim cube As Cube
    Dim referencedTable As Table
    Dim tableIndex As Integer
    Dim rowIndex As Integer

    If mapToCube Then
      cube = DirectCast(Me.Parent.Table.Cube, Cube)
      ' Both keys are looked up through the Try methods so a missing entry can be reported or
      ' ignored rather than failing inside the cube.
      If validateReferences Then
        If cube.TryGetTableIndex(tableKeyValue, tableIndex) Then
          If Not cube.TryGetRowIndex(rowKeyValue, rowIndex) Then
            If Not ignoreInvalidReferences Then
              Throw New System.Exception(String.Format(BranchGuard.MessageCatalog.GetString(24912), tableKeyValue, rowKeyValue))
            End If
            ' The warning path marks the row with -1, which makes the method return False below.
            Application.ReportWarning(String.Format(BranchGuard.MessageCatalog.GetString(24784), tableKeyValue, rowKeyValue))
            rowIndex = -1
          End If
        Else
          If Not ignoreInvalidReferences Then
            Throw New System.Exception(String.Format(BranchGuard.MessageCatalog.GetString(24678), tableKeyValue))
          End If
          Application.ReportWarning(String.Format(BranchGuard.MessageCatalog.GetString(24554), tableKeyValue))
          tableIndex = -1
        End If
      Else
        ' Without validation the cube lookups are used directly, with no Try step.
        tableIndex = cube.GetTableIndex(tableKeyValue)
        rowIndex = cube.GetRowIndex(rowKeyValue)
      End If
      cube = Nothing
    Else
      ' Without mapToCube, validation checks that the table exists in the model and that the row
      ' exists in that table, and the keys then serve as the indexes.
      If validateReferences Then
        referencedTable = Nothing
        If DirectCast(Me.Parent.Model, Model).Tables.TryGetTable(tableKeyValue, referencedTable) Then
          tableIndex = tableKeyValue
          ' For example, with table 5 present and row 12 absent, ignoreInvalidReferences True
          ' gives a warning and False, and False throws.
          If referencedTable.Rows.Contains(New RowKey(rowKeyValue)) Then
            rowIndex = rowKeyValue
          Else
            If Not ignoreInvalidReferences Then
              Throw New System.Exception(String.Format(BranchGuard.MessageCatalog.GetString(25388), referencedTable.Name, rowKeyValue))
            End If
            Application.ReportWarning(String.Format(BranchGuard.MessageCatalog.GetString(25254), referencedTable.Name, rowKeyValue))
            rowIndex = -1
          End If
        Else
          If Not ignoreInvalidReferences Then
            Throw New System.Exception(String.Format(BranchGuard.MessageCatalog.GetString(25148), tableKeyValue))
          End If
          Application.ReportWarning(String.Format(BranchGuard.MessageCatalog.GetString(25024), tableKeyValue))
          tableIndex = -1
        End If
      Else
        ' With neither mapping nor validation, the stored keys pass through as they are.
        tableIndex = tableKeyValue
        rowIndex = rowKeyValue
      End If
    End If

    ' -1 in either index means the reference did not resolve. referencedIndex is then left as the
    ' caller passed it, and the callers pass Nothing.
    If tableIndex = -1 Or rowIndex = -1 Then
      Return False
    End If

    referencedIndex = New ReferenceValue(tableIndex, rowIndex)
    Return True
  End Function

  ''' <summary>
  ''' Moves the reader past one serialized cell without storing it and returns its number of values:
  ''' 1 for a scalar, the stored count for a list, and -1 for an unsupported or unknown tag.
  ''' </summary>
  Friend Function ReadCellCount(ByVal reader As StreamSectionReader) As Integer
    Dim tag As CellTags.CellTag
    Dim count As Integer
    Dim item As Integer
    Dim binaryData As ChunkedByteArray

    tag = CType(reader.ReadByte(), CellTags.CellTag)
    ' -1 stays in place for the tags that have no branch, and those read nothing after the tag.
    count = -1

    Select Case tag
      Case CellTags.CellTag.Boolean
        count = 1
        reader.ReadBoolean()
      Case CellTags.CellTag.BooleanList
        count = reader.ReadInt32()
        For item = 1 To count
          reader.ReadBoolean()
        Next
      Case CellTags.CellTag.Double
        count = 1
        reader.ReadDouble()
      Case CellTags.CellTag.DoubleList
        count = reader.ReadInt32()
        For item = 1 To count
          reader.ReadDouble()
        Next
      Case CellTags.CellTag.Integer
        count = 1
        reader.ReadInt32()
      Case CellTags.CellTag.IntegerList
        count = reader.ReadInt32()
        For item = 1 To count
          reader.ReadInt32()
        Next
      Case CellTags.CellTag.Measure
        count = 1
        reader.ReadDouble()
      Case CellTags.CellTag.MeasureList
        count = reader.ReadInt32()
        For item = 1 To count
          reader.ReadDouble()
        Next
      Case CellTags.CellTag.Reference
        count = 1
        reader.ReadInt32()
        reader.ReadInt32()
      Case CellTags.CellTag.ReferenceList
        count = reader.ReadInt32()
        For item = 1 To count
          reader.ReadInt32()
          reader.ReadInt32()
        Next
      Case CellTags.CellTag.String
        ' String and StringList items are skipped as one Int32 per value.
        count = 1
        reader.ReadInt32()
      Case CellTags.CellTag.StringList
        count = reader.ReadInt32()
        For item = 1 To count
          reader.ReadInt32()
        Next
      Case CellTags.CellTag.Logical
        count = 1
        reader.ReadInt32()
      Case CellTags.CellTag.LogicalList
        count = reader.ReadInt32()
        For item = 1 To count
          reader.ReadInt32()
        Next
      Case CellTags.CellTag.Binary
        count = 1
        ' The ChunkedByteArray is built only so its constructor reads the binary payload off the
        ' stream; the object is then thrown away.
        binaryData = New ChunkedByteArray(reader)
      Case CellTags.CellTag.DateTime, CellTags.CellTag.DateTimeList, CellTags.CellTag.Object, CellTags.CellTag.ObjectList
      Case Else

    End Select

    Return count
  End Function

  ''' <summary>
  ''' Only the column part of the key is used, so the cell removed is the one in this row's column.
  ''' </summary>
  Public Function Remove(ByVal key As CellKey) As Boolean
    Return Me.Remove(key.ColumnKey)

  End Function

  ''' <summary>
  ''' Removes the column's cell and returns False, with no event, when RemoveInternal finds nothing
  ''' to remove.
  ''' </summary>
  Public Function Remove(ByVal key As ColumnKey) As Boolean
    Dim column As ColumnBase
    'Remove the cell from the collection
    If Not Me.RemoveInternal(key) Then Return False

    ' Uses the same suspended-or-collecting rule as ApplyCell.
    If Not Me._model.IsSuspendedEvents OrElse Me._model.IsCollectingEvents Then
      column = Me.Parent.Table.Columns.Item(key)
      ' This event form carries table, row and column keys plus the column type instead of an old
      ' and new Cell, because the removed cell is no longer held here.
      Me._model.OnCellValueChanged(New CellValueChangeEventArgs(Me.Parent.Table.GetKeyValue(), Me.Parent.GetKeyValue(), key.Value, column.ColumnType))
    End If

    Return True
  End Function

  ''' <summary>
  ''' CleanupReferencedBy
  ''' </summary>
  ''' <param name="item"></param>
  ''' <remarks></remarks>
  Protected Sub CleanupReferencedByInternal(ByVal item As Cell)
    Dim referencedIndex As ReferenceValue
    Dim referencedTable As Table

    ' Status-only cells hold no references, so there is nothing to clean up for them.
    If Not item.Status = CellStatus.Available Then
      Exit Sub
    End If

    ' A reference list clears its own registrations; a single reference is taken out of the
    ' model's bookkeeping with the arguments that Add used to record it.
    If TypeOf item.Value Is ReferenceValueList Then
      ' clear the references of the list
      DirectCast(item.Value, ReferenceValueList).ClearReferences()
    ElseIf TypeOf item.Value Is ReferenceValue Then
      referencedIndex = DirectCast(item.Value, ReferenceValue)
      referencedTable = Nothing
      DirectCast(Me.Parent.Model, Model).RemoveCubeRowReferenceColumn(referencedIndex, Me.Parent.Table.GetKeyValue(), item.Column.GetKeyValue(), Me.Parent.GetKeyValue(), referencedTable)
    Else
      Exit Sub
    End If
  End Sub

#End Region

#Region "Update"
  ''' <summary>
  ''' Releases one cell: it resets its column's state, hands the value back to the cube's value
  ''' builder, and then drops any back-references the cell recorded.
  ''' </summary>
  Friend Sub ReleaseCell(ByVal item As Cell)
    item.Column.ResetState()
    DirectCast(Me.Parent.Table.Cube, Cube).GetCellBuilderProvider().GetCellValueBuilder().ReleaseValue(item)
    Me.CleanupReferencedByInternal(item)
  End Sub
#End Region

#Region "Dispose"
  ''' <summary>
  ''' Disposes only once. It clears the cells while Parent and the model are still set, then drops
  ''' both and sets the flag that CheckDisposed tests.
  ''' </summary>
  Friend Overridable Sub SetDisposed()
    If Not Me.IsDisposed Then
      Me.Clear()
      Me._parent = Nothing
      Me._model = Nothing
      Me._isDisposed = True
    End If
  End Sub

  ''' <summary>
  ''' Disposes every cell in place instead of clearing the collection, then detaches the row and
  ''' marks the collection disposed.
  ''' </summary>
  Friend Overridable Sub DisposeAll()
    Dim item As Cell

    For Each item In Me
      item.SetDisposed()
    Next

    Me._parent = Nothing
    Me._isDisposed = True
  End Sub

  Public ReadOnly Property IsDisposed() As Boolean
    Get
      Return Me._isDisposed
    End Get
  End Property
  ''' <summary>
  ''' Guard that the Item and Contains members and the checked Add methods use; after disposal they
  ''' throw ObjectDisposedException naming the runtime type.
  ''' </summary>
  Protected Sub CheckDisposed()
    If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
  End Sub
#End Region

End Class
End Namespace
