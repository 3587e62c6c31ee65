Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace DataModel

  ''' <summary>
  ''' Represents the result of a query. A <c>Row</c> can not be instantiated by a user. 
  ''' Its primary role is to provide user access to all the <c>Cells</c>, <c>Columns</c> and <c>Values</c> associated to it in all ways needed for building up any kind of model.
  ''' </summary>
  <DebuggerDisplay("{DebuggerDisplayValue}")>
  Partial Public MustInherit Class Row
    Implements IDisposable
    Implements ReferenceGeometry.IWithAppearance3D
    Implements IComparable(Of Row)

    ''' <summary>
    ''' Represents the maximum row key value which has been generated using the static FreeRowKey method in the current AppDomain.
    ''' </summary>
    Private Shared lastRowKey As Integer

    Private Shared ReadOnly counterLockObject As Object = New Object

    ''' <summary>
    ''' Returns a new unique RowKey value for the current AppDomain when -1 is given; otherwise returns the given value and keeps track of the maximum.
    ''' </summary>
    ''' <param name="value">The requested key value, or -1 for a new one.</param>
    Friend Overloads Shared Function FreeRowKey(ByVal value As Integer) As Integer
      ' The lock covers the read and the increment together, so two threads can never receive the
      ' same generated key.
      SyncLock counterLockObject
        ' Passing -1 hands out the next key. Any other value is returned unchanged and only raises
        ' the maximum, so later generated keys never collide with it. For example, with lastRowKey
        ' at 5, FreeRowKey(10) returns 10, and the next FreeRowKey(-1) returns 11. An explicit
        ' value at or below the maximum is not checked against keys already in use.
        If value = -1 Then
          lastRowKey += 1
          FreeRowKey = lastRowKey
        Else
          FreeRowKey = value
          If value > lastRowKey Then
            lastRowKey = value
          End If
        End If
      End SyncLock
    End Function

    Private parent As Table
    Private _rowKey As Integer
    Private parentTableKey As Integer
    Private disposed As Boolean

    ''' <summary>
    ''' Initializes a new instance of the <c>Row</c> class.
    ''' </summary>
    ''' <param name="parent">The parent <c>Table</c> of the <c>Row</c>.</param>
    ''' <param name="keyValue">The initial <c>RowKey</c> of the <c>Row</c>.</param>
    Friend Sub New(ByVal parent As Table, ByVal keyValue As Integer)
      Me.parent = parent
      ' The table key and row key are cached in fields so that Key, KeyValue and Reference keep
      ' working after disposal clears the parent.
      parentTableKey = parent.SXca8vI8c
      _rowKey = FreeRowKey(keyValue)
    End Sub

    ''' <summary>
    ''' Represents the local unique identifier of the <c>Row</c>. The combination of <c>Model</c>.<c>BundleId</c>, this <c>RowKey</c> and its <c>Cells</c> <c>ValueKey</c>s provides an unique export identification of the <c>Row</c>.
    ''' </summary>
    Public ReadOnly Property Key() As Belritro.simplebim.Developer.Core.DataCube.Identification.RowKey
      Get
        ' A new RowKey is built from the cached field, so reading it needs no parent and works
        ' after disposal.
        Return New Identification.RowKey(_rowKey)
      End Get
    End Property

    ''' <summary>
    ''' Represents the integer value of the <c>RowKey</c> of this <c>Row</c>.
    ''' </summary>
    Public ReadOnly Property KeyValue As Integer
      Get
        Return _rowKey
      End Get
    End Property

    ''' <summary>
    ''' Represents the unique <c>ReferenceValue</c> which can be used to identify the <c>Row</c> and to access it from a complete <c>Model</c>.<c>BundleId</c>.
    ''' </summary>
    Public ReadOnly Property Reference As ReferenceValue
      Get
        Return New ReferenceValue(parentTableKey, _rowKey)
      End Get
    End Property

    Public ReadOnly Property Table As Table
      Get
        CheckDisposed()
        Return parent
      End Get
    End Property

    Public ReadOnly Property Model As Model
      Get
        CheckDisposed()
        Return DirectCast(parent.Model, Model)
      End Get
    End Property

    Public ReadOnly Property Helper As DataModel.Helpers.RowHelper
      Get
        CheckDisposed()
        ' Each call builds a new helper around this row.
        Return New DataModel.Helpers.RowHelper(Me)
      End Get
    End Property

#Region "ReferencedBy"

    Friend ReadOnly Property TableKeyValue As Integer
      Get
        Return parentTableKey
      End Get
    End Property

    Public Shared ReadOnly Property MaxRowKeyValue() As Integer
      Get
        Return lastRowKey
      End Get
    End Property

    Friend ReadOnly Property ReferencedByData As bFQ9I4Tuh8QsyUMfNK.l6kcInvPLAySQNc8l0
      Get
        Return DirectCast(parent.v6J3WSxbh(Me.KeyValue), bFQ9I4Tuh8QsyUMfNK.l6kcInvPLAySQNc8l0)
      End Get
    End Property

    Friend ReadOnly Property HasReferencedByData As Boolean
      Get
        Return parent.v811oD9x9(Me.KeyValue)
      End Get
    End Property

    Private ReadOnly Property ReferencedByRows As CellValues.ReferenceValueList
      Get
        ' With no referenced-by data, a fresh empty list is returned on each call, so anything
        ' added to it is not stored.
        If Not HasReferencedByData Then
          Return New CellValues.ReferenceValueList
        Else
          Return ReferencedByData.ReferencedByRows
        End If
      End Get
    End Property

    Private ReadOnly Property ReferencedByRowsOfTable(ByVal tableKeyValue As Integer) As CellValues.ReferenceValueList
      Get
        If Not HasReferencedByData Then
          Return New CellValues.ReferenceValueList
        Else
          Return ReferencedByData()(tableKeyValue)
        End If
      End Get
    End Property

    Private ReadOnly Property ReferencedByRowsOfTableIdentity(ByVal tableIdentity As Identification.IdentityBase) As CellValues.ReferenceValueList
      Get
        Dim rtable As Table = Nothing

        If Not HasReferencedByData Then
          Return New CellValues.ReferenceValueList
        End If
        ' An unknown table identity gives an empty list rather than an error.
        If Not DirectCast(Me.Model.Tables, ModelTableCollection).TryGetTable(tableIdentity, rtable) Then
          Return New CellValues.ReferenceValueList
        End If

        Return ReferencedByData()(rtable.SXca8vI8c)
      End Get
    End Property

    Private ReadOnly Property ReferencedByRowsOfColumn(ByVal tableKeyValue As Integer, ByVal columnKeyValue As Integer) As CellValues.ReferenceValueList
      Get
        If Not HasReferencedByData Then
          Return New CellValues.ReferenceValueList
        Else
          Return ReferencedByData()(tableKeyValue, columnKeyValue)
        End If
      End Get
    End Property

    Private ReadOnly Property ReferencedByRowsOfClassification(ByVal tableClassification As Identification.ClassificationBase, ByVal columnIdentity As Identification.IdentityBase) As CellValues.ReferenceValueList
      Get
        If Not HasReferencedByData Then
          Return New CellValues.ReferenceValueList
        Else
          Return ReferencedByData()(tableClassification, columnIdentity, Me.Model)
        End If
      End Get
    End Property

    Protected Friend Overridable Sub ReferencedByAdded()
    End Sub

    Friend Sub RemoveReferencedBy(ByVal sourceTableKey As Integer, ByVal sourceColumnKey As Integer, ByVal sourceRowKey As Integer)
      CheckDisposed()
      DirectCast(parent.TjvDXixpC, nNhhuKj62wVVLHmH4kE.sZ3T5ijKpWmDusCDxoa).feYWiSIt7(Me.KeyValue, sourceTableKey, sourceColumnKey, sourceRowKey)
      Me.ReferencedByRemoved()
    End Sub

    Protected Friend Overridable Sub ReferencedByRemoved()
    End Sub

    ''' <summary>
    ''' Represents the references pointing to this <c>Row</c>. It can also be used to directly access all Rows referring. They technically consist of <c>ReferenceValueList</c>s ending up in <c>ReferenceValue</c>s pointing to this <c>Row</c>. Not available within an export context: will return empty collection in this case.
    ''' </summary>
    Public ReadOnly Property ReferencedBy(ByVal column As DataModel.Columns.ReferencedByColumn) As CellValues.ReferenceValueList
      Get
        Dim result As CellValues.ReferenceValueList = Nothing

        CheckDisposed()
        If Not parent.v811oD9x9(Me.KeyValue) Then
          result = New CellValues.ReferenceValueList
        End If
        ' A referenced-by type not listed here yields an empty list.
        Select Case column.ReferencedByType
          Case DataModel.Columns.ReferencedByColumnType.AnyTableAnyColumn
            result = Me.ReferencedBy
          Case DataModel.Columns.ReferencedByColumnType.TableIdentityAnyColumn
            result = Me.ReferencedBy(column.ReferencedByTableIdentity)
          Case DataModel.Columns.ReferencedByColumnType.TableIdentityColumnIdentity
            result = Me.ReferencedBy(column.ReferencedByTableIdentity, column.ReferencedByColumnIdentity)
          Case DataModel.Columns.ReferencedByColumnType.TableClassificationColumnIdentity
            result = Me.ReferencedBy(column.ReferencedByTableClassification, column.ReferencedByColumnIdentity)
          Case Else
            result = New CellValues.ReferenceValueList
        End Select
        result.PYeF9BPcg(True)
        Return result
      End Get
    End Property

    ''' <summary>
    ''' Represents the references pointing to this <c>Row</c>. It can also be used to directly access all Rows referring. They technically consist of <c>ReferenceValueList</c>s ending up in <c>ReferenceValue</c>s pointing to this <c>Row</c>. Not available within an export context: will return empty collection in this case.
    ''' </summary>
    Public ReadOnly Property ReferencedBy As CellValues.ReferenceValueList
      Get
        CheckDisposed()
        Return Me.ReferencedByRows
      End Get
    End Property

    ''' <summary>
    ''' Represents the references pointing to this <c>Row</c>. It can also be used to directly access all Rows referring. They technically consist of <c>ReferenceValueList</c>s ending up in <c>ReferenceValue</c>s pointing to this <c>Row</c>. Not available within an export context: will return empty collection in this case.
    ''' </summary>
    Public ReadOnly Property ReferencedBy(ByVal tableKey As Identification.TableKey) As CellValues.ReferenceValueList
      Get
        CheckDisposed()
        Return Me.ReferencedByRowsOfTable(tableKey.Value)
      End Get
    End Property

    ''' <summary>
    ''' Represents the references pointing to this <c>Row</c>. It can also be used to directly access all Rows referring. They technically consist of <c>ReferenceValueList</c>s ending up in <c>ReferenceValue</c>s pointing to this <c>Row</c>. Not available within an export context: will return empty collection in this case.
    ''' </summary>
    Public ReadOnly Property ReferencedBy(ByVal tableIdentity As Identification.IdentityBase) As CellValues.ReferenceValueList
      Get
        CheckDisposed()
        Return Me.ReferencedByRowsOfTableIdentity(tableIdentity)
      End Get
    End Property

    ''' <summary>
    ''' Represents the references pointing to this <c>Row</c>. It can also be used to directly access all Rows referring. They technically consist of <c>ReferenceValueList</c>s ending up in <c>ReferenceValue</c>s pointing to this <c>Row</c>. Not available within an export context: will return empty collection in this case.
    ''' </summary>
    Public ReadOnly Property ReferencedBy(ByVal tableKey As Identification.TableKey, ByVal columnKey As Identification.ColumnKey) As CellValues.ReferenceValueList
      Get
        CheckDisposed()
        Return Me.ReferencedByData()(tableKey.Value, columnKey.Value)
      End Get
    End Property

    ''' <summary>
    ''' Represents the references pointing to this <c>Row</c>. It can also be used to directly access all Rows referring. They technically consist of <c>ReferenceValueList</c>s ending up in <c>ReferenceValue</c>s pointing to this <c>Row</c>. Not available within an export context: will return empty collection in this case.
    ''' </summary>
    Public ReadOnly Property ReferencedBy(ByVal tableIdentity As Identification.IdentityBase, ByVal columnIdentity As Identification.IdentityBase) As CellValues.ReferenceValueList
      Get
        Dim rcolumn As ColumnBase = Nothing
        Dim rtable As Table = Nothing

        CheckDisposed()
        ' An unknown table or column identity gives an empty list rather than an error.
        If Not DirectCast(Me.Model.Tables, ModelTableCollection).TryGetTable(tableIdentity, rtable) Then
          Return New CellValues.ReferenceValueList
        End If
        If Not rtable.TryGetColumn(columnIdentity, rcolumn) Then
          Return New CellValues.ReferenceValueList
        End If
        Return Me.ReferencedByRowsOfColumn(rtable.SXca8vI8c, rcolumn.HkBSkLbCd)
      End Get
    End Property

    ''' <summary>
    ''' Represents the references pointing to this <c>Row</c>. It can also be used to directly access all Rows referring. They technically consist of <c>ReferenceValueList</c>s ending up in <c>ReferenceValue</c>s pointing to this <c>Row</c>. Not available within an export context: will return empty collection in this case.
    ''' </summary>
    Public ReadOnly Property ReferencedBy(ByVal tableClassification As Identification.ClassificationBase, ByVal columnIdentity As Identification.IdentityBase) As CellValues.ReferenceValueList
      Get
        CheckDisposed()
        Return Me.ReferencedByRowsOfClassification(tableClassification, columnIdentity)
      End Get
    End Property

    Public ReadOnly Property ReferencedByCells() As ChainedReadOnlyCollection(Of Cell)
      Get
        Dim l As List(Of Cell)

        If Not Me.HasReferencedByData Then
          l = New List(Of Cell)
        Else
          l = Me.ReferencedByData.ReferencedByCells(Me.Model)
        End If
        ' When nothing refers to this row, the collection is empty and its first item is Nothing.
        Return New ChainedReadOnlyCollection(Of Cell)(l, l.Count, l.FirstOrDefault)
      End Get
    End Property

#End Region

#Region "ReferenceGeometry and Appearances"

    ''' <summary>
    ''' true, if the Row has an associated ReferenceGeometry like Placements, Shapes, Swept-Areas/Solids or others.
    ''' </summary>
    Public ReadOnly Property HasReferenceGeometry As Boolean
      Get
        Return parent.lb9MadQKa(Me.KeyValue)
      End Get
    End Property

    ''' <summary>
    ''' The current ReferenceGeometry of the Row.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometry As RowReferenceGeometry
      Get
        Return parent.WybBlo3kP(Me.KeyValue)
      End Get
    End Property

    Private ReadOnly Property CurrentAppearance3DOverride() As ReferenceGeometry.Appearance3D
      Get
        Return parent.ajt(Me.Key)
      End Get
    End Property

    Protected Sub SetAppearance3DOverride(ByVal other As Row)
      parent.HKh76ik3y(Me.Key, other.CurrentAppearance3DOverride)
    End Sub

    Public ReadOnly Property HasAppearance3DParent As Boolean Implements ReferenceGeometry.IWithAppearance3D.HasAppearance3DParent
      Get
        ' Always true, because every row falls back to its table for appearance.
        Return True
      End Get
    End Property

    Public ReadOnly Property Appearance3DParent As ReferenceGeometry.IWithAppearance3D Implements ReferenceGeometry.IWithAppearance3D.Appearance3DParent
      Get
        CheckDisposed()
        Return DirectCast(Me.Table, ReferenceGeometry.IWithAppearance3D)
      End Get
    End Property

    Public ReadOnly Property HasAppearance3DOverride As Boolean
      Get
        CheckDisposed()
        Return parent.U30Y0dWc6(Me.Key)
      End Get
    End Property

    Public ReadOnly Property Appearance3DOverride As ReferenceGeometry.Appearance3D
      Get
        CheckDisposed()
        Return parent.ajt(Me.Key)
      End Get
    End Property

    Public Sub SetAppearance3DOverride(ByVal key As String) Implements ReferenceGeometry.IWithAppearance3D.SetAppearance3DOverride
      CheckDisposed()
      If String.IsNullOrEmpty(key) Then
        Throw New ArgumentException(Resources.Message20359, NameOf(key))
      End If
      If Not DirectCast(Me.Table.Model, Model).Cube.Appearances3D.Contains(key) Then
        Throw New ArgumentException(Resources.TableKeyNotFound & key & Resources.ExpressionParameterEnd, NameOf(key))
      End If
      ' Both checks run before the existing override is removed, so a rejected key leaves the
      ' previous override in place.
      Me.RemoveAppearance3DOverride()
      parent.HKh76ik3y(Me.Key, DirectCast(Me.Table.Model, Model).Cube.Appearances3D(key))
    End Sub

    Public Sub RemoveAppearance3DOverride() Implements ReferenceGeometry.IWithAppearance3D.RemoveAppearance3DOverride
      CheckDisposed()
      parent.uDEOFVedJ(Me.Key)
    End Sub

    Public Function TryGetAppearance3DColor(ByRef color As System.Drawing.Color) As Boolean Implements ReferenceGeometry.IWithAppearance3D.TryGetAppearance3DColor
      Dim a3d As ReferenceGeometry.Appearance3D
      CheckDisposed()
      a3d = parent.ajt(Me.Key)
      ' The row's override wins only if it defines a colour; otherwise the table answers. An
      ' override that defines only transparency still defers colour to the table.
      If a3d IsNot Nothing Then
        If a3d.DefinesColor Then
          color = a3d.Color
          Return True
        End If
      End If
      Return DirectCast(Me.Appearance3DParent, ReferenceGeometry.IWithAppearance3D).TryGetAppearance3DColor(color)

    End Function

    Public Function TryGetAppearance3DTransparency(ByRef transparency As ReferenceGeometry.Transparency) As Boolean Implements ReferenceGeometry.IWithAppearance3D.TryGetAppearance3DTransparency
      Dim a3d As ReferenceGeometry.Appearance3D
      CheckDisposed()
      a3d = parent.ajt(Me.Key)
      If a3d IsNot Nothing Then
        ' The same fallback as for colour: without a transparency in the row's override, the table
        ' decides both the value and the result.
        If a3d.DefinesTransparency Then
          transparency = a3d.Transparency
          Return True
        End If
      End If
      Return DirectCast(Me.Appearance3DParent, ReferenceGeometry.IWithAppearance3D).TryGetAppearance3DTransparency(transparency)
    End Function

#End Region

#Region "equality"
    ''' <summary>
    ''' Returns the HashCode for this <c>Row</c>.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode() As Integer
      ' Equality and hashing use the row key alone; the table is not considered.
      Return _rowKey.GetHashCode
    End Function

    ''' <summary>
    ''' Checks for equality within an untyped <c>Object</c>.
    ''' </summary>
    ''' <returns># True if both <c>Object</c>s are the same <c>Row</c>; False otherwise.</returns>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
      If TypeOf obj Is Row Then
        Return _rowKey.Equals(DirectCast(obj, Row)._rowKey)
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Checks for equality within another typed <c>Row</c>.
    ''' </summary>
    ''' <returns># True if both <c>Row</c>s are the same <c>Row</c>; False otherwise.</returns>
    Public Overloads Function Equals(ByVal item As Row) As Boolean
      If item Is Nothing Then Return False
      Return _rowKey.Equals(item._rowKey)
    End Function

    Public Overloads Function Equals(ByVal other As Row, ByVal filter As Query.ColumnCollection) As Boolean

      CheckDisposed()

      If other Is Nothing Then
        Return False
      End If

      ' Rows from different tables are never equal under this overload, even if their cells match.
      If Me.Table <> other.Table Then
        Return False
      End If

      ' The same key means the same row, so the cell comparison is skipped.
      If Me.KeyValue = other.KeyValue Then
        Return True
      End If

      Dim col As ColumnBase
      Dim blnSet As Boolean

      For Each col In Me.Table.Columns

        blnSet = True

        ' A filter of Nothing compares every column. Otherwise only the columns in the filter are
        ' compared, and the rest may differ.
        If filter IsNot Nothing Then
          blnSet = filter.Contains(col)
        End If

        If blnSet Then
          If Not Me.Cells(col.Key) = other.Cells(col.Key) Then
            Return False
          End If
        End If

      Next

      Return True
    End Function

    ''' <summary>
    ''' Campares to a given row
    ''' </summary>
    Public Function CompareTo(ByVal other As Row) As Integer Implements System.IComparable(Of DataCube.DataModel.Row).CompareTo
      ' Rows are ordered by key. other must not be Nothing.
      Return _rowKey.CompareTo(other._rowKey)
    End Function

    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    Public ReadOnly Property DebuggerDisplayValue() As String
      Get
        Try
          ' Touching Table after disposal throws ObjectDisposedException. Catching it lets the
          ' debugger show the message instead of failing.
          Return String.Format(Resources.DebuggerRow, Me.Table.Name, Me.KeyValue)
        Catch ex As Exception
          Return ex.Message
        End Try
      End Get
    End Property

    Public Shared Operator =(ByVal left As Row, ByVal right As Row) As Boolean
      ' Nothing equals only Nothing. A row compared with Nothing is never equal to it.
      If left Is Nothing Then
        Return right Is Nothing
      End If
      Return left.Equals(right)
    End Operator

    Public Shared Operator <>(ByVal left As Row, ByVal right As Row) As Boolean
      Return Not left = right
    End Operator

#End Region

#Region "IDisposable Members (TableRowCollection internal dependent)"

    Public ReadOnly Property IsDisposed As Boolean
      Get
        Return disposed
      End Get
    End Property

    ''' <summary>
    ''' Releases all resources of the <c>Row</c>.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
      ' Removal goes through the table's row collection rather than being done directly. The
      ' disposed check makes a second call a no-op, which matters because the parent is Nothing
      ' after the first one.
      If Not Me.IsDisposed Then
        parent.Rows.Remove(Me.Key)
      End If
    End Sub

#Region "DisposeAll"

    Friend Sub DisposeInternal()

      Dim cellsToDispose As List(Of Cell)
      Dim lview As DataModelView.ModelView
      Dim rc As Cell
      Dim rers As List(Of Cell)
      Dim lrv As ReferenceValueList

      rers = Nothing
      If Me.IsDisposed Then Exit Sub

      ' Incoming references are only unlinked when bBiHsWc1u returns false; otherwise the row is
      ' dropped without touching the cells that point to it.
      If Not DirectCast(parent.Model, Model).bBiHsWc1u() Then
        ' Tables that keep no referenced-by data must search for referring cells with K0WID1ALW;
        ' other tables read them from the stored referenced-by data.
        If Not Me.Table.AllowReferencedBy Then
          rers = Me.Table.K0WID1ALW(Me.Reference)
        ElseIf Me.HasReferencedByData Then
          rers = Me.ReferencedByData.ReferencedByCells(Me.Model)
        End If
      End If

      'Remove incoming and outgoing links
      If rers IsNot Nothing Then
        cellsToDispose = New List(Of Cell)

        For Each rc In rers
          ' Only available cells are changed; cells in any other status keep their reference to
          ' this row.
          If rc.Status = CellStatus.Available Then
            ' A cell holding a single reference has no meaning without this row, so the whole cell
            ' is disposed.
            If TypeOf rc.Value Is ReferenceValue Then
              cellsToDispose.Add(rc)
            ElseIf TypeOf rc.Value Is ReferenceValueList Then
              lrv = DirectCast(rc.Value, ReferenceValueList)
              ' When the list does not contain this row's reference, the cell is left as it is.
              If lrv.Remove(Me.Reference, False) Then
                ' A list left empty is disposed like a single-reference cell. A connected list is
                ' committed through the table. A detached list is written back into the row's
                ' cells.
                If lrv.Count = 0 Then
                  cellsToDispose.Add(rc)
                ElseIf lrv.IsConnected Then
                  rc.Table.CommitReferenceValueList(rc, lrv)
                Else
                  rc.Row.Cells.Add(rc.Column.Key, lrv)
                End If
              End If
            End If
          End If
        Next

        ' Disposal waits until the scan is done, so no cell is disposed while the referring cells
        ' are still being walked.
        For Each rc In cellsToDispose
          rc.Dispose()
        Next

        If Me.Table.AllowReferencedBy Then
          ' The referenced-by entry is cleared only for tables that keep one, and only after the
          ' referring cells have let go of it.
          parent.ajr(Me.KeyValue)
        End If
      End If

      DirectCast(parent.Model, Model).y4Xy2ynrl(Me)

      'Remove all outgoing references from ModelViews
      If DirectCast(parent.Model, Model).ModelViews IsNot Nothing Then
        For Each lview In DirectCast(parent.Model, Model).ModelViews
          lview.aqh(Me.Reference)
        Next
      End If

      ' This is the same call as RemoveAppearance3DOverride, so a removed row leaves no colour or
      ' transparency override behind.
      parent.uDEOFVedJ(Me.Key)
      parent.oFJPbTARx(Me.Key)
      Me.Cells.SetDisposed()

      'Remove this row from table & inner collection
      parent.Rows.RemoveRowFromInternalCollection(Me)
      ' The parent is cleared last because every step above reads it. After this, only Key,
      ' KeyValue, Reference, TableKeyValue and IsDisposed still work; members that call
      ' CheckDisposed throw.
      parent = Nothing
      disposed = True

    End Sub

#End Region

    ''' <summary>
    ''' Unlike DisposeInternal, this unlinks no references, model views or appearance overrides, and
    ''' it leaves the row in its table's collection. It only disposes the cells and marks the row
    ''' disposed.
    ''' </summary>
    Friend Overridable Sub DisposeAll()
      Me.Cells.DisposeAll()
      Me.parent = Nothing
      disposed = True
    End Sub

    Protected Sub CheckDisposed()
      ' The exception names the runtime type, so subclasses report their own name.
      If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
    End Sub

#End Region

  End Class

End Namespace
