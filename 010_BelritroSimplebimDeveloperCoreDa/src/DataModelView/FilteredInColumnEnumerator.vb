'Ignore Spelling: Enumerable

Imports System.Collections.Generic

Namespace DataModelView

    ''' <summary>
    ''' Yields only the table's in-scope columns that the table reports as filtered in; e.g. with
    ''' in-scope A, B, C and only B filtered in, the first MoveNext skips A and stops on B, and the
    ''' second skips C and returns False.
    ''' </summary>
    Public Class FilteredInColumnEnumerator

        Implements IEnumerator(Of ColumnView)


        ''' <summary>
        ''' Reads the in-scope collection once and opens its enumerator before the first item, so
        ''' Current holds no column until MoveNext returns True.
        ''' </summary>
        Friend Sub New(table As TableView)
            MyBase.New
            Me.Table = table
            Me.Columns = table.InScopeColumns
            Me.Enumerable = Me.Columns.GetEnumerator
        End Sub


        Private Table As TableView


        Private Columns As TableViewInscopeColumnCollection


        Private Enumerable As IEnumerator(Of ColumnView)


        Public ReadOnly Property Current As ColumnView Implements IEnumerator(Of ColumnView).Current
            Get
                Return Me.Enumerable.Current
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

        ''' <summary>
        ''' Keeps advancing the inner enumerator until a column passes IsColumnFilteredIn; an empty
        ''' collection returns False on the first call.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            While Me.Enumerable.MoveNext
                If Me.Table.IsColumnFilteredIn(Me.Enumerable.Current) Then Return True
            End While
            Return False
        End Function

        ''' <summary>
        ''' Opens a fresh enumerator from the stored collection; Dispose clears that collection, so
        ''' Reset must come before Dispose.
        ''' </summary>
        Public Sub Reset() Implements IEnumerator.Reset
            Me.Enumerable = Me.Columns.GetEnumerator
        End Sub


        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.Disposed Then
                If disposing Then
                    Me.Columns = Nothing
                    Me.Table = Nothing
                End If
            End If
            Me.Disposed = True
        End Sub


        <System.Diagnostics.CodeAnalysis.SuppressMessage("Design", "CA1063:Implement IDisposable Correctly")>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private Disposed As Boolean

    End Class

End Namespace
