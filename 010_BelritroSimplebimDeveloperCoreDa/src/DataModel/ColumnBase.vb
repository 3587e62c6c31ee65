Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace DataModel
''' <summary>
''' The basis of all columns.
''' </summary>
<DebuggerDisplay("{DebuggerDisplayValue}")>
Public MustInherit Class ColumnBase
    Inherits ModelItemBase
    Implements IDisposable, IComparable(Of ColumnBase), IIdentifiable

#Region "Constructor, destructor and other stuff"

    Private Shared _instanceCounter As Integer
    Private Shared _syncRoot As Object = New Object()

    ''' <summary>
    ''' A column of the table whose source identity is the given identity. A keyValue of -1 takes
    ''' the next key from the shared counter; any other key is used as given and raises the counter.
    ''' </summary>
    Friend Sub New(ByVal identity As IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
        MyBase.New(parent.Table.Model)
        SyncLock _syncRoot
            If keyValue = -1 Then
                _instanceCounter += 1
                keyValue = _instanceCounter
            ElseIf keyValue > _instanceCounter Then
                _instanceCounter = keyValue
            End If
        End SyncLock
        Me._keyValue = keyValue
        Me._parent = parent
        Me._tableKeyValue = parent.Table.KeyValue
        Me._cells = New ColumnCellCollection(Me)
        Me._classifications = New ColumnClassificationCollection(Me)
        Me._identities = New ColumnIdentityCollection(Me)
        Me._identities.Add(identity)
    End Sub

#End Region

#Region "Column type"
    Public MustOverride ReadOnly Property ColumnType() As ColumnType

    Friend MustOverride ReadOnly Property ColumnTypeAsString() As String

    Public MustOverride ReadOnly Property AggregationType() As AggregationType

    ''' <summary>
    ''' Gets whether the column contains numeric values.
    ''' </summary>
    Public MustOverride ReadOnly Property IsNumericColumn() As Boolean

    ''' <summary>
    ''' Gets whether the column is a reference column.
    ''' </summary>
    Public MustOverride ReadOnly Property IsReferenceColumn() As Boolean

#End Region

#Region "Key handling"

    'Member variables
    Private _keyValue As Integer
    Private _valueCount As Integer
    Private _identities As ColumnIdentityCollection
    Private _classifications As ColumnClassificationCollection

    Public ReadOnly Property Identities() As ColumnIdentityCollection
        Get
            Me.CheckDisposed()
            Return Me._identities
        End Get
    End Property

    Public ReadOnly Property Classifications() As ColumnClassificationCollection
        Get
            Me.CheckDisposed()
            Return Me._classifications
        End Get
    End Property

    'Represents the unique key value of the column within the table. Only called from the ColumnKey 
    'constructor after a new key value was created so that NO new call of the "NextKeyValue" property. 
    'is neccessary.
    Friend Sub SetKeyValue(ByVal newKeyValue As Integer)
        Me._keyValue = newKeyValue
    End Sub

    ''' <summary>
    ''' Re-points both collections at this column through OnOwnerChanged. Until this runs,
    ''' _identities is Nothing and Name, Description and SourceIdentity fail.
    ''' </summary>
    Friend Sub SetKeyInformation(ByVal columnKey As ColumnKey, ByVal columnIdentities As ColumnIdentityCollection, _
        ByVal columnClassifications As ColumnClassificationCollection)
        Me._keyValue = columnKey.Value
        Me._identities = columnIdentities
        Me._identities.SetParent(Me)
        Me._classifications = columnClassifications
        Me._classifications.Attach(Me)
    End Sub

    ''' <summary>
    ''' Gets the key of the object.
    ''' </summary>
    ''' <remarks>The key is unique only within the parent table of the column. Different tables can
    ''' contain columns with the same key.</remarks>
    Public ReadOnly Property Key() As ColumnKey
        Get
            ' A new ColumnKey is built on every call from the stored value.
            Return New ColumnKey(Me._keyValue)
        End Get
    End Property

    ''' <summary>
    ''' Gets the value of the key.
    ''' </summary>
    ''' <remarks>The key is unique only within the parent table of the column. Different tables can
    ''' contain columns with the same key.</remarks>
    Public ReadOnly Property KeyValue() As Integer
        Get
            Return Me._keyValue
        End Get
    End Property

#End Region

#Region "Table handling"

    'Member variables
    Private _tableKeyValue As Integer
    'Represents the table's column collection.
    Private _parent As TableColumnCollection

    Public ReadOnly Property Table() As Table
        Get
            Me.CheckDisposed()
            Return Me._parent.Table
        End Get
    End Property

    ''' <summary>
    ''' Readable after disposal, as is KeyValue, since neither checks the disposed state.
    ''' </summary>
    Public ReadOnly Property TableKeyValue() As Integer
        Get
            Return Me._tableKeyValue
        End Get
    End Property

#End Region

#Region "Cell handling"

    Private _cells As ColumnCellCollection

    ''' <summary>
    ''' No disposal check here; after Dispose this returns Nothing.
    ''' </summary>
    Public ReadOnly Property Cells() As ColumnCellCollection
        Get
            Return Me._cells
        End Get
    End Property

#End Region

#Region "List types"

    Private _isListOfList As Boolean
    Private _listType As ListType

    Public Property IsListOfList() As Boolean
        Get
            Return Me._isListOfList
        End Get
        Set(ByVal value As Boolean)
            Me._isListOfList = value
        End Set
    End Property

    Public Property ListType() As ListType
        Get
            Return Me._listType
        End Get
        Set(ByVal value As ListType)
            Me._listType = value
        End Set
    End Property

#End Region

#Region "ModelItemBase"

    'Represents the table's column collection.
    Protected ReadOnly Property Parent() As TableColumnCollection
        Get
            Return Me._parent
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Me.CheckDisposed()
            Return Me._identities.SourceIdentity.Name
        End Get
    End Property

    Public Overrides ReadOnly Property Description() As String
        Get
            Me.CheckDisposed()
            Return Me._identities.SourceIdentity.Description
        End Get
    End Property

    Public Overrides ReadOnly Property SourceIdentity() As IdentityBase
        Get
            Me.CheckDisposed()
            Return Me._identities.SourceIdentity
        End Get
    End Property

#End Region

#Region "IIdentifiable"

    Friend ReadOnly Property IdentityCube() As Cube Implements IIdentifiable.IdentityCube
        Get
            Return Me.Cube
        End Get
    End Property

    Friend ReadOnly Property IdentityModel() As Model Implements IIdentifiable.IdentityModel
        Get
            Return Me.Model
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the table's identities neither contain the item's key nor return a
    ''' value for it, so a duplicate key yields False.
    ''' </summary>
    Friend Function CheckAddIdentity(ByVal item As IdentityBase) As Boolean Implements IIdentifiable.CheckAddIdentity
        If Me.Table.Identities.Contains(item.KeyValue) Then
            Return False
        Else
            If Me.Table.Identities.lookupColumn(item.KeyValue) Is Nothing Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Friend Sub RegisterIdentity(ByVal item As IdentityBase) Implements IIdentifiable.RegisterIdentity
        ' Registered in the table's identities under this column's key and in the model-wide ones under its table key.
        Me._parent.Table.Identities.addColumnIdentity(item, Me.KeyValue, Me.TableKeyValue)
    End Sub

    Friend Sub UnregisterIdentity(ByVal identityKeyValue As Integer) Implements IIdentifiable.UnregisterIdentity
        ' Removed from the table's and the model-wide identities by the table key value.
        Me._parent.Table.Identities.removeColumnIdentity(identityKeyValue, Me.TableKeyValue)
    End Sub

#End Region

#Region "Equality/Comparison members"

    Public Overloads Shared Operator =(ByVal left As ColumnBase, ByVal right As ColumnBase) As Boolean
        ' Two Nothing operands are equal; a Nothing left against a non-Nothing right is not.
        ' Otherwise this defers to Equals, comparing keys only.
        If CObj(left) Is Nothing Then Return CObj(right) Is Nothing
        Return left.Equals(right)
    End Operator

    Public Overloads Shared Operator <>(ByVal left As ColumnBase, ByVal right As ColumnBase) As Boolean
        ' Safe for a Nothing left operand because it goes through the = operator, not Equals.
        Return Not left = right
    End Operator

#End Region

#Region "Overrides and overidables"

    Public Overrides Function ToString() As String
        Me.CheckDisposed()
        ' List aggregation appends the table's suffix; every other aggregation returns the bare
        ' type string.
        Select Case Me.AggregationType
            Case Belritro.Simplebim.Developer.Core.DataCube.AggregationType.[Single]
                Return Me.ColumnTypeAsString
            Case Belritro.Simplebim.Developer.Core.DataCube.AggregationType.List
                Return Me.ColumnTypeAsString & My.Resources.ListColumnToStringSuffix
            Case Else
                Return Me.ColumnTypeAsString & ""
        End Select
    End Function

    Public ReadOnly Property HasValues() As Boolean
        Get
            ' As with ValueCount, a zero count still lets the subclass answer through
            ' HasValuesOverride.
            Select Case True
                Case Me._valueCount > 0
                    Return True
                Case Else
                    Return Me.HasValuesOverride()
            End Select
        End Get
    End Property
    Protected Overridable Function HasValuesOverride() As Boolean
        Return False
    End Function

    Public ReadOnly Property ValueCount() As Integer
        Get
            ' A count of zero or below defers to ValueCountOverride, so a subclass can report
            ' values it does not track through IncreaseValueCount.
            Select Case True
                Case Me._valueCount > 0
                    Return Me._valueCount
                Case Else
                    Return Me.ValueCountOverride()
            End Select
        End Get
    End Property
    Protected Overridable Function ValueCountOverride() As Integer
        Return 0
    End Function

    Friend Sub IncreaseValueCount()
        Me._valueCount += 1
    End Sub

    Friend Sub DecreaseValueCount()
        ' No lower bound is enforced; ValueCount falls back to the override once this reaches zero
        ' or below.
        Me._valueCount -= 1
    End Sub

    Friend Sub SetValueCount(ByVal count As Integer)
        Me._valueCount = count
    End Sub

#Region "GetHashCode, Equals, CompareTo"

    ''' <summary>
    ''' Hashes the key value alone, matching Equals, so equal columns land in the same bucket.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me._keyValue.GetHashCode
    End Function

    ''' <summary>
    ''' Equality uses only the key value. Keys are unique only within a table, so columns of
    ''' different tables with the same key compare equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        'This function had to be overriden since it gets called on the right side of an
        'assignment on a non-initalized Identity-Object. In this case, CType is not operator overloaded and would
        'throw an exception although it would return True in this case by calling Object.Equals.
        If TypeOf obj Is ColumnBase Then Return Me._keyValue.Equals(CType(obj, ColumnBase)._keyValue)
        Return False
    End Function

    ''' <summary>
    ''' Sorting orders columns by key value.
    ''' </summary>
    Public Function CompareTo(ByVal other As ColumnBase) As Integer Implements IComparable(Of ColumnBase).CompareTo
        Return Me._keyValue.CompareTo(other._keyValue)
    End Function

#End Region

#End Region

#Region "DebuggerDisplayValue"
    ''' <summary>
    ''' Gets the value displayed by the debugger.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue() As String
        Get
            ' Table and Name throw ObjectDisposedException after disposal, so the debugger shows
            ' the exception message instead of failing.
            Try
                Return String.Format("{0}[{1}]", Me.Table.Name, Me.Name)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Get
    End Property
#End Region

#Region "IDisposable"
    'Member variables
    Private _disposed As Boolean

    ''' <summary>
    ''' Gets whether the object was disposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me._disposed
        End Get
    End Property

    ''' <summary>
    ''' Disposes an object of type ColumnBase
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Me.IsDisposed Then Exit Sub

        Me._cells.Dispose()
        Me._cells = Nothing

        ' Rows may be Nothing, in which case no row cells are visited.
        If Me._parent.Table.Rows IsNot Nothing Then
            Dim columnCell As Cell
            For Each tableRow As Row In Me._parent.Table.Rows
                columnCell = tableRow.Cells(Me.Key)
                ' Only cells whose status is Available are disposed; other cells are left as they
                ' are.
                If columnCell.Status = CellStatus.Available Then columnCell.Dispose()
            Next
        End If

        Me._parent.DoRemove(Me)
        Me._parent.Table.Model.Tables.DeregisterNotLockedColumn(Me)
        Me._identities.DisposeManaged()
        Me._identities = Nothing
        Me._classifications.Detach()
        Me._classifications = Nothing
        Me._parent = Nothing

        Me.DisposeBase()
        Me._disposed = True
    End Sub

    ''' <summary>
    ''' Disposes the identity
    ''' </summary>
    Friend Sub DisposeIdentity()
        Me._identities.DisposeManaged()
        Me._classifications.Detach()
        Me.DisposeBase()
        Me._disposed = True
    End Sub

    ''' <summary>
    ''' Drops the identity and classification references without disposing them, unlike
    ''' DisposeIdentity. Neither variant touches cells, rows or the parent collection.
    ''' </summary>
    Friend Sub DisposeExceptIdentity()
        Me._identities = Nothing
        Me._classifications = Nothing
        Me.DisposeBase()
        Me._disposed = True
    End Sub
#End Region

#Region "Utilities"
    'Raises an exception if the object is closed.
    Private Sub CheckDisposed()
        If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
    End Sub
#End Region

End Class
End Namespace
