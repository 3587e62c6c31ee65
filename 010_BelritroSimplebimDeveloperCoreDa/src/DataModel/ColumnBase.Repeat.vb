' Defines the abstract base for a table column. Subclasses supply the value type, aggregation kind
' and numeric and reference flags. The base holds the column's integer id, its identity and
' classification collections, its cells and its owning column collection. The identity-owner
' callbacks send registration to the table's identity registry and unregistration to the model's
' registry. Equality, hashing and ordering read only the integer id. A value counter kept up by
' friend callers backs HasValues and ValueCount. Dispose detaches the column from rows, its parent
' collection and the model registry before marking it disposed.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
#Region "ColumnBase"
  ''' <summary>
  ''' Base class for the columns of a table.
  ''' </summary>
  <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")> _
  Public MustInherit Class ColumnBase
    Inherits ModelItemBase
    Implements IDisposable, IComparable(Of ColumnBase), IdentityContracts.IIdentityOwner

#Region "Properties"
    ''' <summary>
    ''' The ColumnTypeInfo related to this column.
    ''' </summary>
    Public MustOverride ReadOnly Property ColumnType() As ColumnType

    ''' <summary>
    ''' A string that identifies the type of the values in this columns. Mainly used as metadata for export.
    ''' </summary>
    Friend MustOverride ReadOnly Property ColumnTypeAsString() As String

    Public MustOverride ReadOnly Property AggregationType() As AggregationType

    ''' <summary>
    ''' Indicates weather the culumns type supports calculating arithmetic opperations.
    ''' </summary>
    Public MustOverride ReadOnly Property IsNumericColumn As Boolean


    ''' <summary>
    ''' Indicates, that the column type references a row of another table. Hence the type specific value can passed to Table.GetRowByReference.
    ''' For instance implemented by InstanceIdColumn.
    ''' </summary>
    Public MustOverride ReadOnly Property IsReferenceColumn As Boolean

    ''' <summary>
    ''' Contains the identities for this column.
    ''' </summary>
    Public ReadOnly Property Identities As ColumnIdentityCollection
      Get
        ' After disposal this throws ObjectDisposedException instead of handing out a released
        ' collection.
        CheckDisposed()
        Return _identities
      End Get
    End Property
    Private _identities As ColumnIdentityCollection

    ''' <summary>
    ''' Contains the classifications for this column.
    ''' </summary>
    Public ReadOnly Property Classifications As ColumnClassificationCollection
      Get
        CheckDisposed()
        Return _classification
      End Get
    End Property
    Private _classification As ColumnClassificationCollection

    ''' <summary>
    ''' Set internal ElementId
    ''' </summary>
    Friend Sub SetId(ByVal id As Integer)
      ' Key, Equals, GetHashCode and CompareTo all read _id, so changing it changes the column's
      ' identity everywhere at once, including its hash in any hash-based collection already
      ' holding it.
      _id = id
    End Sub
    ''' <summary>
    ''' Initializes basic properties of the column.
    ''' </summary>
    ''' <param name="key">The key to be used to identify the column within the table.</param>
    Friend Sub Init(ByVal key As ColumnKey, ByVal columnIdentities As ColumnIdentityCollection, ByVal classifications As ColumnClassificationCollection)
      ' The id comes from the key's Value, so Key later rebuilds an equal ColumnKey. Init must run
      ' before Name, Description or SourceIdentity, because those read _identities.
      _id = key.Value
      _identities = columnIdentities
      _identities.SetOwner(Me)
      _classification = classifications
      _classification.SetOwner(Me)
    End Sub

    ''' <summary>
    ''' The key of the column.
    ''' </summary>
    Public ReadOnly Property Key() As ColumnKey
      Get
        ' A new ColumnKey is built on each call, and there is no disposal check, so Dispose can
        ' still use Key while it walks the rows.
        Return New ColumnKey(_id)
      End Get
    End Property

    ''' <summary>
    ''' The Table this column belongs to.
    ''' </summary>
    Public ReadOnly Property Table() As Table
      Get
        CheckDisposed()
        ' Resolved through the parent collection; after Dispose, CheckDisposed throws before the
        ' released _parent could be dereferenced.
        Return Parent.Table
      End Get
    End Property

    ''' <summary>
    ''' All the cells in this column.
    ''' </summary>
    Public ReadOnly Property Cells As ColumnCellCollection
      Get
        Return _cells
      End Get
    End Property
    Private _cells As ColumnCellCollection

    Protected ReadOnly Property Parent() As TableColumnCollection
      Get
        Return _parent
      End Get
    End Property
    Private _parent As TableColumnCollection

    ''' <summary>
    ''' The unique id of the column in its table.
    ''' </summary>
    Private _id As Integer
    Friend ReadOnly Property Id() As Integer
      Get
        Return _id
      End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
      Get
        CheckDisposed()
        ' Name and Description are not stored on the column; both are read from the source
        ' identity in the identity collection.
        Return _identities.SourceIdentity.Name
      End Get
    End Property
    Public Overrides ReadOnly Property Description() As String
      Get
        CheckDisposed()
        Return _identities.SourceIdentity.Description
      End Get
    End Property
    Public Overrides ReadOnly Property SourceIdentity() As IdentityBase
      Get
        CheckDisposed()
        Return _identities.SourceIdentity
      End Get
    End Property

    ''' <summary>
    ''' These shadow the base Cube and Model with narrower types; DirectCast throws
    ''' InvalidCastException if the base returns a different type.
    ''' </summary>
    Friend Shadows ReadOnly Property IdentityCube() As Cube
      Get
        Return DirectCast(MyBase.Cube, Cube)
      End Get
    End Property
    Friend Shadows ReadOnly Property IdentityModel() As Model
      Get
        Return DirectCast(MyBase.Model, Model)
      End Get
    End Property

    Friend Function CheckAddIdentity(ByVal item As IdentityBase) As Boolean Implements IdentityContracts.IIdentityOwner.CheckAddIdentity
      ' An identity is refused when the table already knows its key value, checked both by
      ' ContainsKey and by GetIdentityByKey; the add is allowed only when neither finds it.
      If Table.Identities.ContainsKey(item.KeyValue) Then Return False

      If Table.Identities.GetIdentityByKey(item.KeyValue) IsNot Nothing Then Return False

      Return True
    End Function
    Friend Sub RegisterIdentity(ByVal item As IdentityBase) Implements IdentityContracts.IIdentityOwner.RegisterIdentity
      ' Registration goes to the table's identity registry with this column's id and the table
      ' key, while UnregisterIdentity goes to the model's registry with the identity key and the
      ' table key.
      Parent.Table.Identities.Register(item, Id, Table.KeyValue)
    End Sub

    Friend Sub UnregisterIdentity(ByVal keyValue As Integer) Implements IdentityContracts.IIdentityOwner.UnregisterIdentity
      Parent.Table.Model.Identities.Unregister(keyValue, Table.KeyValue)
    End Sub

    Public Overrides Function ToString() As String
      CheckDisposed()

      ' Single yields the bare type string, List appends " List", and any other aggregation value
      ' appends " Topic".
      Select Case AggregationType
        Case DataCube.AggregationType.Single
          Return ColumnTypeAsString
        Case DataCube.AggregationType.List
          Return ColumnTypeAsString & " List"
        Case Else
          Return ColumnTypeAsString & " Topic"
      End Select
    End Function

    ''' <summary>
    ''' Indicates, that at least one cell containes a value ( != Boolean.Null, String.Empty, DateTime.Null, Numeric.Null)
    ''' </summary>
    Public ReadOnly Property HasValues() As Boolean
      Get
        ' A positive counter answers directly. For example, after two AddCountValue calls and one
        ' ReduceCountValue the count is 1 and the result is True without calling the hook. At zero
        ' or below, the overridable hook decides, and it returns False by default.
        If _valueCount > 0 Then Return True
        Return HasValuesOverride()
      End Get
    End Property

    Public ReadOnly Property ValueCount() As Integer
      Get
        ' A counter of zero or below falls through to ValueCountOverride, which returns 0 unless
        ' overridden.
        If _valueCount > 0 Then Return _valueCount
        Return ValueCountOverride()
      End Get
    End Property
    Private _valueCount As Integer
#End Region

#Region "Public/protected Methods"
    Protected Overridable Function HasValuesOverride() As Boolean
      Return False
    End Function

    Protected Overridable Function ValueCountOverride() As Integer
      Return 0
    End Function

    ''' <summary>
    ''' The counter has no bounds check, and SetCount overwrites whatever the increments and
    ''' decrements produced.
    ''' </summary>
    Friend Sub AddCountValue()
      _valueCount += 1
    End Sub
    Friend Sub ReduceCountValue()
      _valueCount -= 1
    End Sub
    Friend Sub SetCount(ByVal count As Integer)
      _valueCount = count
    End Sub

    ''' <summary>
    ''' Hashing on _id alone matches Equals, which also compares only ids.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
      Return _id.GetHashCode()
    End Function
#End Region

#Region "Overrides"
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      ' The TypeOf test also returns False for Nothing.
      If Not TypeOf obj Is ColumnBase Then
        Return False
      End If

      Return _id.Equals(CType(obj, ColumnBase)._id)
    End Function

    Public Function CompareTo(ByVal other As ColumnBase) As Integer Implements System.IComparable(Of ColumnBase).CompareTo
      ' Orders columns by ascending id; other is dereferenced directly.
      Return _id.CompareTo(other._id)
    End Function

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public ReadOnly Property DebuggerDisplayValue() As String
      Get
        ' Any failure, such as the ObjectDisposedException Table raises after disposal, is shown
        ' as its message instead of breaking the debugger view.
        Try
          Return String.Format("Col[{0}.{1}]", Table.Name, Name)
        Catch ex As Exception
          Return ex.Message
        End Try
      End Get
    End Property

    Public Overloads Shared Operator =(ByVal left As ColumnBase, ByVal right As ColumnBase) As Boolean
      ' Two Nothing operands are equal, and Nothing against a column is unequal; otherwise Equals
      ' decides by id. The <> operator simply negates this.
      If left Is Nothing Then
        Return right Is Nothing
      End If
      Return left.Equals(right)
    End Operator

    Public Overloads Shared Operator <>(ByVal left As ColumnBase, ByVal right As ColumnBase) As Boolean
      Return Not left = right
    End Operator

    Shared Sub New()
      _syncRoot = New Object
    End Sub
    Private Shared _syncRoot As Object
    Private Shared _counter As Integer
#End Region

#Region "IDisposable"
    Public ReadOnly Property IsDisposed() As Boolean
      Get
        Return _disposed
      End Get
    End Property
    Private _disposed As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
      ' A repeated Dispose returns early here.
      If IsDisposed Then Exit Sub

      ' Cells are released first. Then each row's cell under this column's key is disposed if it
      ' is still Available.
      Cells.Clear()
      _cells = Nothing

      ' Remove from rows.
      If Parent.Table.Rows IsNot Nothing Then
        For Each row In Parent.Table.Rows
          Dim cell = row.Cells(Key)
          If cell.Status = CellStatus.Available Then
            cell.Dispose()
          End If
        Next
      End If

      ' Both calls go through Parent, so they must come before _parent is set to Nothing below.
      Parent.Remove(Me)
      Parent.Table.Model.Tables.UnregisterColumn(Me)

      _identities.Clear()
      _identities = Nothing

      _classification.Clear()
      _classification = Nothing

      _parent = Nothing

      ' The disposed flag is set last, so CheckDisposed-guarded members used during teardown, such
      ' as Table, still work.
      DisposeBase()

      _disposed = True
    End Sub

    Friend Sub DisposeIdentitiesBase()
      ' This disposes only the identity and classification items before marking the column
      ' disposed. Cells, row cells, parent membership and the model registration are left as they
      ' are.
      _identities.DisposeItems()
      _classification.DisposeItems()
      DisposeBase()
      _disposed = True
    End Sub

    Friend Sub DisposeModelChange()
      ' This drops the references without clearing or disposing the collections' items.
      _identities = Nothing
      _classification = Nothing
      DisposeBase()
      _disposed = True
    End Sub
    Private Sub CheckDisposed()
      ' The exception names the runtime subclass, not ColumnBase.
      If IsDisposed Then
        Throw New ObjectDisposedException(Me.GetType().FullName)
      End If
    End Sub
#End Region
  End Class
#End Region
End Namespace
