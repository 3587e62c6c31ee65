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


    ''' <summary>
    ''' Set True only for the duration of ClearAllRowsFromAllTables. While it is True,
    ''' GetTableByCache skips ValidateRowReference, so references into rows that are being cleared
    ''' are not reported.
    ''' </summary>
    Private _enableUnsafeRowReferences As Boolean



#Region "Cube"


    Public ReadOnly Property Cube As Cube
      Get
        ' Each public accessor in this file checks disposal first, so any use of a disposed model
        ' fails before a field is read.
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


#End Region

#Region "Row reference ability"

    ''' <summary>
    ''' Unlike the public properties here, this one does not check disposal, so internal lookup code
    ''' can read the flag cheaply on every call.
    ''' </summary>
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

    ''' <summary>
    ''' When True, OnInvalidRowReference throws an ArgumentException instead of logging.
    ''' ValidateAllRowReferences sets this only for its own run and then restores the earlier value.
    ''' </summary>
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







#End Region

#Region "Tables"




#End Region

#Region "Row indexer"

    ''' <summary>
    ''' Each call can move only one bound because of the ElseIf chain, which is enough once the
    ''' first value has set both. A value equal to either bound changes nothing.
    ''' </summary>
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

        ' Each read builds a new RowKey from the current lower bound kept by SetRowMaxIndex.
        Return New RowKey(_minRowIndex)
      End Get
    End Property


    Public ReadOnly Property MaxRowKey As RowKey
      Get
        Me.ThrowIfDisposed()

        ' Each read builds a new RowKey from the current upper bound kept by SetRowMaxIndex.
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

        ' AppendAppearanceGroup adds rows to this collection.
        Return _groups
      End Get
    End Property




#End Region


  End Class

End Namespace
