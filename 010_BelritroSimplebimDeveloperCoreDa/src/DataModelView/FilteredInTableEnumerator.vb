'Ignore Spelling: Enumerable

Imports System.Collections.Generic

Namespace DataModelView

    ''' <summary>
    ''' Filters the model's in-scope tables through the model's TableFilteringAllows, exposing each
    ''' accepted table as Current and passing over the rest.
    ''' </summary>
    Public Class FilteredInTableEnumerator

        Implements IEnumerator(Of TableView)


        ''' <summary>
        ''' Reads InScopeTables from the model once, so Reset reuses that same collection object
        ''' instead of asking the model again.
        ''' </summary>
        Friend Sub New(model As ModelView)
            MyBase.New
            Me.ModelView = model
            Me.Tables = model.InScopeTables
            Me.Enumerable = Me.Tables.GetEnumerator
        End Sub


        Private ModelView As ModelView


        Private Tables As ModelViewInscopeTableCollection


        Private Enumerable As IEnumerator(Of TableView)


        Public ReadOnly Property Current As TableView Implements IEnumerator(Of TableView).Current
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
        ''' Loops until a table is allowed or the inner enumerator ends; e.g. with T1 rejected and
        ''' T2 allowed, one call advances twice and stops on T2.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            While Me.Enumerable.MoveNext
                If Me.ModelView.TableFilteringAllows(Me.Enumerable.Current) Then Return True
            End While
            Return False
        End Function

        ''' <summary>
        ''' Reset gets a new enumerator from the stored collection; it depends on Tables, which
        ''' Dispose sets to Nothing.
        ''' </summary>
        Public Sub Reset() Implements IEnumerator.Reset
            Me.Enumerable = Me.Tables.GetEnumerator
        End Sub


        ''' <summary>
        ''' Clears the table collection and model references only when disposing is True; Disposed
        ''' is set either way, so repeat calls change nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.Disposed Then
                If disposing Then
                    Me.Tables = Nothing
                    Me.ModelView = Nothing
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
