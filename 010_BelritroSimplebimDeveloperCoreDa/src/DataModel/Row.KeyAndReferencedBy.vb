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

    Private parentTableKey As Integer
    Private disposed As Boolean


    ''' <summary>
    ''' Represents the local unique identifier of the <c>Row</c>. The combination of <c>Model</c>.<c>BundleId</c>, this <c>RowKey</c> and its <c>Cells</c> <c>ValueKey</c>s provides an unique export identification of the <c>Row</c>.
    ''' </summary>
    Public ReadOnly Property Key() As Belritro.simplebim.Developer.Core.DataCube.Identification.RowKey
      Get
        ' A new RowKey is built from the cached field, so reading it needs no parent and works
        ' after disposal.
        Return New Identification.RowKey(_rowKeyValue)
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



    Friend ReadOnly Property ReferencedByData As Global.ReferencedByIndexes.ReferencedByIndexBase
      Get
        Return _table.ReferencedBy(Me.KeyValue)
      End Get
    End Property

    Friend ReadOnly Property HasReferencedByData As Boolean
      Get
        Return _table.HasReferencedBy(Me.KeyValue)
      End Get
    End Property

    Private ReadOnly Property ReferencedByRows As CellValues.ReferenceValueList
      Get
        ' With no referenced-by data, a fresh empty list is returned on each call, so anything
        ' added to it is not stored.
        If Not HasReferencedByData Then
          Return New CellValues.ReferenceValueList
        Else
          Return ReferencedByData.AllReferencedByRows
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
        If Not Me.Model.Tables.TryGetTable(tableIdentity, rtable) Then
          Return New CellValues.ReferenceValueList
        End If

        Return ReferencedByData()(rtable.KeyValue)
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


    Friend Sub RemoveReferencedBy(ByVal sourceTableKey As Integer, ByVal sourceColumnKey As Integer, ByVal sourceRowKey As Integer)
      CheckDisposed()
      _table.RowsReferencedBy.RemoveRange(Me.KeyValue, sourceTableKey, sourceColumnKey, sourceRowKey)
      Me.ReferencedByRemoved()
    End Sub










#End Region

#Region "ReferenceGeometry and Appearances"


    ''' <summary>
    ''' The current ReferenceGeometry of the Row.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometry As RowReferenceGeometry
      Get
        Return _table.ReferenceGeometryOf(Me.KeyValue)
      End Get
    End Property

    Private ReadOnly Property CurrentAppearance3DOverride() As ReferenceGeometry.Appearance3D
      Get
        Return _table.RowAppearance3DOverride(Me.Key)
      End Get
    End Property

    Protected Sub SetAppearance3DOverride(ByVal other As Row)
      _table.AddRowAppearance3DOverride(Me.Key, other.CurrentAppearance3DOverride)
    End Sub









#End Region

#Region "equality"

    ''' <summary>
    ''' Checks for equality within an untyped <c>Object</c>.
    ''' </summary>
    ''' <returns># True if both <c>Object</c>s are the same <c>Row</c>; False otherwise.</returns>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
      If TypeOf obj Is Row Then
        Return _rowKeyValue.Equals(DirectCast(obj, Row)._rowKeyValue)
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
      Return _rowKeyValue.Equals(item._rowKeyValue)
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





#End Region

#Region "IDisposable Members (TableRowCollection internal dependent)"



#Region "DisposeAll"


#End Region



#End Region

  End Class

End Namespace
