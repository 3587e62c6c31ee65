' Stores data-model columns keyed by their integer KeyValue, one column per key. Replace
' overwrites the column already under a key, and Merge adds only those columns of another
' collection whose keys are absent.
Imports System.Collections.ObjectModel

Namespace DataModel
    ''' <summary>
    ''' Collection of columns that are part of a data model.
    ''' </summary>
    Public NotInheritable Class ColumnCollection
        Inherits KeyedCollection( Of Integer, ColumnBase )

        Protected Overrides Function GetKeyForItem(item As ColumnBase) As Integer
            Return item.KeyValue
        End Function

        Public Sub New()
            MyBase.New
        End Sub

        Public Function Replace(item As ColumnBase) As Boolean
            If Me.Contains(item.KeyValue) Then
                ' Overwrites at the old item's position, so order is kept; a missing key returns
                ' False and adds nothing.
                Me.SetItem(Me.IndexOf(Me(item.KeyValue)), item)
                Return True
            End If
            
            Return False
        End Function

        Public Overloads Sub Merge(other As ColumnCollection)
            For Each otherColumn As ColumnBase In other
                ' On a shared key, this collection's column is kept.
                If Me.Contains(otherColumn.KeyValue) Then
                    Continue For
                End If
                Me.Add(otherColumn)
            Next
        End Sub
    End Class
End Namespace
