Option Compare Text

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel

  Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements IWithAppearance3D
    Implements IComparable(Of Model)


    Private _enableUnsafeRowReferences As Boolean



#Region "Cube"


    Public ReadOnly Property Cube As Cube
      Get
        Me.ThrowIfDisposed()

        Return _cube
      End Get
    End Property

#End Region


    Public ReadOnly Property Identities As ModelIdentityCollection
      Get
        Me.ThrowIfDisposed()

        Return _identities
      End Get
    End Property


    Public ReadOnly Property Classifications As ModelClassificationCollection
      Get
        Me.ThrowIfDisposed()

        Return _classifications
      End Get
    End Property


    Public ReadOnly Property Tables As ModelTableCollection
      Get
        Me.ThrowIfDisposed()

        Return _tables
      End Get
    End Property


#Region "refresh cache"

    Public Sub ClearAllRowsFromAllTables()

      Me.ThrowIfDisposed()

      ' Validation is off while rows are removed, so GetTableByCache does not report references to
      ' rows that are being cleared. It is switched back on only after the classification columns
      ' are also removed.
      _enableUnsafeRowReferences = True

      For Each table As Table In Tables
        table.Rows.Clear()
      Next


      For Each table As Table In Tables
        table.RemoveClassificationColum()
      Next

      _enableUnsafeRowReferences = False

    End Sub

#End Region

#Region "Row reference ability"

    Friend ReadOnly Property EnableUnsafeRowReferences As Boolean
      Get
        Return _enableUnsafeRowReferences
      End Get
    End Property


    Public Property UseUnsafeRowReferences As Boolean
      Get
        Me.ThrowIfDisposed()

        Return _useUnsafeRowReferences
      End Get
      Set(value As Boolean)
        Me.ThrowIfDisposed()

        _useUnsafeRowReferences = value
      End Set
    End Property

    Public Property TrowInvalidRowReferenceExceptions As Boolean
      Get
        Me.ThrowIfDisposed()

        Return _throwInvalidRowReferenceExceptions
      End Get
      Set(value As Boolean)
        Me.ThrowIfDisposed()

        _throwInvalidRowReferenceExceptions = value
      End Set
    End Property

    Private Sub OnInvalidRowReference(ByVal message As String)

      ' When throwing is enabled the exception replaces the log entry, so the message is not
      ' logged.
      If TrowInvalidRowReferenceExceptions Then
        Throw New ArgumentException(message)
      End If

      Log(message)

    End Sub

    Private Sub ValidateRowReference(cellValue As ReferenceValue, sourceTableName As String, sourceColumnName As String)

      ' A table name that does not match any table gives Nothing, which is reported as an invalid
      ' reference.
      Dim itemTable As Table = Tables.ItemByName(cellValue.TableName)

      ValidateRowReference(itemTable,
                           cellValue.RowIndex,
                           sourceTableName,
                           sourceColumnName)

    End Sub




    Public Sub ValidateAllRowReferences(throwExceptions As Boolean)

      Dim save As Boolean

      Me.ThrowIfDisposed()

      ' The caller's throw setting is saved and put back at the end, so validating does not change
      ' it permanently.
      save = TrowInvalidRowReferenceExceptions

      TrowInvalidRowReferenceExceptions = throwExceptions

      TraceOut(String.Format("'{0}': Validating rowkeys.", Name))

      For Each table As Table In Tables

        For Each row As Row In table.Rows

          For Each column As ColumnBase In table.Columns

            If column.ColumnType = ColumnType.Reference Then

              Dim cell As Cell = row.Cells.ItemFromColumnId(column.Id)

              ' Only cells with an available value are checked. A Single column holds one
              ' ReferenceValue, and any other aggregation holds a ReferenceValueList.
              If cell.Status = CellStatus.Available Then

                If column.AggregationType = AggregationType.Single Then

                  Dim refValue As ReferenceValue = DirectCast(cell.Value, ReferenceValue)
                  ValidateRowReference(refValue, table.Name, column.Name)

                Else

                  For Each itemValue As ReferenceValue In DirectCast(cell.Value, ReferenceValueList)

                    ValidateRowReference(itemValue, table.Name, column.Name)

                  Next

                End If

              End If

            End If

          Next

          If table.HasClassificationColumn Then

            ' Classification values are always a list of references. The column name is left
            ' empty, so messages name only the source table.
            For Each itemValue As ReferenceValue In DirectCast(row.ClassificationItemValue, ReferenceValueList)

              ValidateRowReference(itemValue, table.Name, vbNullString)

            Next

          End If

        Next

      Next

      TraceOut(String.Format("'{0}': Rowkeys validated.", Name))

      TrowInvalidRowReferenceExceptions = save

    End Sub

#End Region

#Region "Tables"




#End Region

#Region "Row indexer"

    Friend Sub SetRowMaxIndex(value As Int32)

      ' -1 marks that no index has been recorded yet, so the first value sets both bounds. For
      ' example, the values 5, 9, 2 give min 2 and max 9.
      If _minRowIndex = -1 Then
        _minRowIndex = value
        _maxRowIndex = value
      ElseIf value > _maxRowIndex Then
        _maxRowIndex = value
      ElseIf value < _minRowIndex Then
        _minRowIndex = value
      End If

    End Sub



    Public ReadOnly Property MinRowKey As RowKey
      Get
        Me.ThrowIfDisposed()

        Return New RowKey(_minRowIndex)
      End Get
    End Property


    Public ReadOnly Property MaxRowKey As RowKey
      Get
        Me.ThrowIfDisposed()

        Return New RowKey(_maxRowIndex)
      End Get
    End Property

#End Region

#Region "Appearance"

    Public ReadOnly Property GroupCategories As ModelRowGroupCategoryCollection
      Get
        Me.ThrowIfDisposed()

        Return _groupCategories
      End Get
    End Property

    Public ReadOnly Property Groups As ModelRowGroupCollection
      Get
        Me.ThrowIfDisposed()

        Return _groups
      End Get
    End Property


    Friend Sub AppendAppearanceGroup(group As Row)
      Groups.Add(group)
    End Sub


#End Region


  End Class

End Namespace
