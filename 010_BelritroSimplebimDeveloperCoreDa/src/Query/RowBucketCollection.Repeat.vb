' Keeps query results in insertion order in a private list that grows only through Add. Callers
' read it through Count and a read-only view.
Imports System.Collections.ObjectModel

Namespace Query

  ''' <summary>
  ''' This class represents a RowBucketCollection. A RowBucketCollection is a list of query results.
  ''' </summary>
  Public NotInheritable Class RowBucketCollection

#Region "Fields"

    Private _items As List(Of RowBucket)

#End Region

#Region "Constructors"

    Public Sub New()
      MyBase.New()
      _items = New List(Of RowBucket)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Accepts Nothing and repeated buckets unchecked.
    ''' </summary>
    Public Sub Add(item As RowBucket)
      _items.Add(item)
    End Sub

#Region "Properties"

    Public ReadOnly Property Count As Integer
      Get
        Return _items.Count
      End Get
    End Property

    Public ReadOnly Property Items As ReadOnlyCollection(Of RowBucket)
      Get
        ' Each call wraps the live list anew, so the view shows later Adds but cannot change it.
        Return New ReadOnlyCollection(Of RowBucket)(_items)
      End Get
    End Property

#End Region

#End Region

  End Class

End Namespace
