' Holds columns keyed by their ColumnKey, and merges other column collections into itself. Merge
' adds only columns whose key is not yet present, so on a duplicate key the column already held
' wins.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Tables


Namespace Query
Public NotInheritable Class ColumnCollection
    Inherits ChainedKeyedCollection(Of ColumnKey, ColumnBase)


#Region "Constructors"

    Public Sub New()

    End Sub

#End Region




#Region "Private methods"
    ''' <summary>
    ''' Each column is indexed under its own Key.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As ColumnBase) As Identification.ColumnKey
        Return item.Key
    End Function
#End Region

#Region "Merge Method"
    Public Sub Merge(ByVal other As ColumnCollection)
        Dim colEnumerator As Generic.IEnumerator(Of ColumnBase) = Nothing

        Try
            colEnumerator = other.GetEnumerator

            Do While colEnumerator.MoveNext

                Dim currentColumn As ColumnBase = colEnumerator.Current
                ' The check skips columns whose key already exists; merging a collection into
                ' itself therefore adds nothing.
                If Not Me.Contains(currentColumn.Key) Then
                    Me.Add(currentColumn)
                End If
            Loop
        Finally
            ' The variable stays Nothing when GetEnumerator itself fails, so the guard avoids a
            ' second exception while the first one propagates.
            If colEnumerator IsNot Nothing Then
                colEnumerator.Dispose()
            End If
        End Try
    End Sub
#End Region



End Class
End Namespace
