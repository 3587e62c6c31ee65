' Gives read-only access to a RowGroupCollection by forwarding key lookup, membership tests,
' count, enumeration and the common-classification query to the wrapped collection. It keeps only
' the reference it is given, so changes made to that collection are visible here.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    Public Class RowGroupReadOnlyCollection
        Implements IEnumerable(Of RowGroupBase)

        Private ReadOnly seed As RowGroupCollection


        ''' <summary>
        ''' The collection is stored as given, not copied.
        ''' </summary>
        Public Sub New(seed As RowGroupCollection)
            Me.seed = seed
        End Sub


        Default Public ReadOnly Property Item(key As GroupKey) As RowGroupBase
            Get
                Return Me.seed(key)
            End Get
        End Property

        Public ReadOnly Property Contains(item As GroupKey) As Boolean
            Get
                Return Me.seed.Contains(item)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Me.seed.Count
            End Get
        End Property

        Public ReadOnly Property First As RowGroupBase
            Get
                ' An empty collection yields Nothing, so callers never see the exception
                ' Enumerable.First raises on an empty sequence.
                If Me.Count = 0 Then Return Nothing

                ' The cast selects the generic view of seed, so the first item comes back typed as
                ' RowGroupBase.
                Return Enumerable.First(Of RowGroupBase)(CType(Me.seed, IEnumerable(Of RowGroupBase)))
            End Get
        End Property

        Public Function TryGetMostSpecificCommonClassification(rootClassification As ClassificationBase, ByRef commonClassification As ClassificationBase) As Boolean
            Return Me.seed.TryGetMostSpecificCommonClassification(rootClassification, commonClassification)
        End Function

#Region "IEnumerable"


        Public Function GetEnumerator() As IEnumerator(Of RowGroupBase) Implements IEnumerable(Of RowGroupBase).GetEnumerator
            Return Me.seed.GetEnumerator()
        End Function

        ''' <summary>
        ''' Delegates to the generic enumerator, so both enumerations walk seed the same way.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

#End Region

    End Class
End Namespace
