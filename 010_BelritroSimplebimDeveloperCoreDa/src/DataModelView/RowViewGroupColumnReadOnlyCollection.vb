' Gives a read-only view over a RowViewGroupColumnCollection, taking IdentityKey or IdentityBase
' arguments and turning them into the integer keys the inner collection uses. It keeps a reference
' to the seed collection rather than a copy, so columns added to or removed from the seed later
' show up here. Count, lookups and enumeration all go straight to that inner collection, and the
' class offers no members that change it.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    Public Class RowViewGroupColumnReadOnlyCollection
        Implements IEnumerable(Of RowViewGroupColumn)

#Region "Fields"

        Private ReadOnly m_RowViewGroupColumnCollection As RowViewGroupColumnCollection

#End Region

#Region "Properties and Indexers"

        ''' <summary>
        ''' Passes key.Value to the keyed collection, where a missing key throws; callers unsure
        ''' whether a key is present should use Contains or TryGetItem.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As IdentityKey) As RowViewGroupColumn
            Get
                Return Me.m_RowViewGroupColumnCollection.Item(key.Value)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Me.m_RowViewGroupColumnCollection.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns the first row view group column in the collection,
        ''' if present. If the collection is empty, returns null instead.
        ''' </summary>
        Public ReadOnly Property First() As RowViewGroupColumn
            Get
                ' Count is an Integer used as a condition, so any non-zero count is True; an empty
                ' collection returns Nothing rather than throwing.
                If Me.m_RowViewGroupColumnCollection.Count Then
                    Return Me.m_RowViewGroupColumnCollection.First
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

#Region "Methods"

        Public Sub New(ByVal seed As RowViewGroupColumnCollection)
            MyBase.New()
            Me.m_RowViewGroupColumnCollection = seed
        End Sub

        Public Function Contains(ByVal key As IdentityKey) As Boolean
            Return Me.m_RowViewGroupColumnCollection.Contains(key.Value)
        End Function

        ''' <summary>
        ''' Converts the identity to its key and defers to the IdentityKey overload; column keeps
        ''' its previous value when there is no match.
        ''' </summary>
        Public Function TryGetItem(ByVal identity As Identification.IdentityBase, ByRef column As RowViewGroupColumn) As Boolean
            Return Me.TryGetItem(identity.Key, column)
        End Function

        Public Function TryGetItem(ByVal key As IdentityKey, ByRef column As RowViewGroupColumn) As Boolean
            Return Me.m_RowViewGroupColumnCollection.TryGetItem(key.Value, column)
        End Function

#End Region

#Region "IEnumerable(Of RowViewGroupColumn)"

        Public Function GetEnumerator() As IEnumerator(Of RowViewGroupColumn) Implements IEnumerable(Of RowViewGroupColumn).GetEnumerator
            Return Me.m_RowViewGroupColumnCollection.GetEnumerator()
        End Function

        ''' <summary>
        ''' Non-generic enumeration reuses the generic enumerator, so both walk the same inner items
        ''' in the same order.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

#End Region

    End Class

End Namespace
