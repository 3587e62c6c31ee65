' Exposes a column view's cells as an enumerable sequence, handing iteration to an enumerator
' built from the view's table and its model column's cells.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.Collections.Generic
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView

    Public Class ColumnViewInScopeCellCollection
        Implements IEnumerable(Of Cell)

        Private m_ColumnView As ColumnView

        Friend Sub New(parent As ColumnView)

            MyBase.New()

            Me.m_ColumnView = parent

        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Cell) Implements IEnumerable(Of Cell).GetEnumerator
            ' Table and cells are read from the view on each call, so every enumeration starts
            ' fresh.
            Return New ColumnViewInScopeCellCollectionEnumerator(Me.m_ColumnView.Table, Me.m_ColumnView.ModelColumn.Cells)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            ' The non-generic path reuses the generic enumerator.
            Return GetEnumerator()
        End Function

    End Class

End Namespace
