Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.DataModelExtensions
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Util

Namespace DataModel
  Partial Public MustInherit Class TableRowCollection
#Region "Interfaces"

    Implements IEnumerable(Of Row)

#End Region

#Region "Constructors"

    Friend Sub New(table As Table)
      Me.m_table = table
    End Sub

    Friend Sub New(table As Table, capacity As Integer)
      Me.New(table)
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Adds a new <see cref="Row" />.
    ''' </summary>
    Public Overloads Function Add() As Row
      ' Each Add overload first creates the row through AddInternal, then passes it to the model's
      ' OnRowAdded, so no row is returned unregistered.
      Dim row = AddInternal()
      m_table.Model.OnRowAdded(row)
      Return row
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Row" />.
    ''' </summary>
    ''' <param name="actorKey">The actor key.</param>
    Public Overloads Function Add(ByRef actorKey As Actor3DKey) As Row
      Dim row = AddInternal(actorKey)
      m_table.Model.OnRowAdded(row)
      Return row
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Row" /> from source.
    ''' </summary>
    ''' <param name="sourceRow">The source row.</param>
    Public Overloads Function Add(sourceRow As Row) As Row
      Dim row = AddInternal(sourceRow)
      m_table.Model.OnRowAdded(row)
      Return row
    End Function


    ''' <summary>
    ''' Removes the <see cref="DataModel.Row" /> identified by the given <see cref="Key" />.
    ''' </summary>
    ''' <param name="key">The key.</param>
    Public Overridable Function Remove(key As RowKey) As Boolean
      Dim removedRow As Row = Nothing
      ' An unknown key returns False without reading the indexer or notifying the model.
      If Not Contains(key) Then Return False

      removedRow = Me(key)
      If RemoveInternal(key) Then
        ' The reference is taken before DisposeInternal runs, and the model is told only when
        ' RemoveInternal succeeded.
        Dim removedRowReference = removedRow.Reference
        removedRow.DisposeInternal()
        m_table.Model.OnRowRemoved(removedRowReference)
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' A second call returns at once; rows are left undisposed, unlike DisposeAll.
    ''' </summary>
    Friend Overridable Sub SetDisposed()
      If m_isDisposed Then Return

      m_table = Nothing
      m_isDisposed = True
    End Sub

    ''' <summary>
    ''' Disposes all the <see cref="Row">rows</see>.
    ''' </summary>
    Friend Overridable Sub DisposeAll()
      For Each row In Me
        row.DisposeAll()
      Next row
      ' With the table cleared, ParentTable returns Nothing and the Add methods throw
      ' NullReferenceException at m_table.Model.
      m_table = Nothing

      m_isDisposed = True
    End Sub

#End Region

#Region "Properties"

    Friend ReadOnly Property ParentTable As Table
      Get
        Return m_table
      End Get
    End Property

    Public ReadOnly Property IsDisposed As Boolean
      Get
        Return m_isDisposed
      End Get
    End Property

#End Region

#Region "Operations"

#End Region

#Region "Data"

    Private m_table As Table
    Private m_isDisposed As Boolean

#End Region
  End Class
End Namespace
