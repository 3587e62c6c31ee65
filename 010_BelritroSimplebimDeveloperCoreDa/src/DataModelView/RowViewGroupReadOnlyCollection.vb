' Gives a read-only view over a RowViewGroupCollection keyed by GroupKey. It holds the seed by
' reference, so it reflects later changes to that collection. Lookups, Count and enumeration are
' forwarded to the seed unchanged. Unlike the group-column wrapper, keys pass through as they are
' with no conversion.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    Public Class RowViewGroupReadOnlyCollection
        Implements IEnumerable(Of RowViewGroup)

#Region "Fields"

        Private ReadOnly m_RowViewGroupCollection As RowViewGroupCollection

#End Region

#Region "Properties and Indexers"

        ''' <summary>
        ''' A missing key is handled by the inner collection's indexer; TryGetItem or Contains suit
        ''' keys that may be absent.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As GroupKey) As RowViewGroup
            Get
                Return Me.m_RowViewGroupCollection.Item(key)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Me.m_RowViewGroupCollection.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns the first row view group in the collection,
        ''' if present. If the collection is empty, returns null instead.
        ''' </summary>
        Public ReadOnly Property First() As RowViewGroup
            Get
                ' Any non-zero Integer count counts as True, so only an empty collection reaches
                ' the Nothing branch.
                If Me.m_RowViewGroupCollection.Count Then
                    Return Me.m_RowViewGroupCollection.First
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

#Region "Methods"

        Public Sub New(ByVal seed As RowViewGroupCollection)
            MyBase.New()
            Me.m_RowViewGroupCollection = seed
        End Sub

        Public Function Contains(ByVal key As GroupKey) As Boolean
            Return Me.m_RowViewGroupCollection.Contains(key)
        End Function

        ''' <summary>
        ''' Forwards to the inner collection's TryGetItem, which decides both the result and what
        ''' column holds on a miss.
        ''' </summary>
        Public Function TryGetItem(ByVal key As GroupKey, ByRef column As RowViewGroup) As Boolean
            Return Me.m_RowViewGroupCollection.TryGetItem(key, column)
        End Function

#End Region

#Region "IEnumerable(Of RowViewGroup)"

        Public Function GetEnumerator() As IEnumerator(Of RowViewGroup) Implements IEnumerable(Of RowViewGroup).GetEnumerator
            Return Me.m_RowViewGroupCollection.GetEnumerator()
        End Function

        ''' <summary>
        ''' The non-generic interface member delegates to the generic enumerator, so both give the
        ''' same sequence.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

#End Region

    End Class
End Namespace
