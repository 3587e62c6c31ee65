' Stores row view group columns keyed by the integer KeyValue of each column's Identity, so
' lookups go by that number rather than by position. KeyedCollection requires unique keys, so
' adding two columns with equal key values throws.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    Public NotInheritable Class RowViewGroupColumnCollection
        Inherits KeyedCollection(Of Integer, RowViewGroupColumn)

#Region "Methods"

        Protected Overrides Function GetKeyForItem(ByVal item As RowViewGroupColumn) As Integer
            Return item.Identity.KeyValue
        End Function

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Returns False and leaves item unchanged when the key is absent, which avoids the
        ''' exception that Item(key) throws for a missing key.
        ''' </summary>
        Public Function TryGetItem(ByVal key As Integer, ByRef item As RowViewGroupColumn) As Boolean

            If Me.Contains(key) Then
                item = Me.Item(key)
                Return True
            Else
                Return False
            End If

        End Function

#End Region

    End Class

End Namespace
