Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query
''' <summary>
''' The GroupColumnCollection is a collection of <see cref="DataModel.RowGroupColumn"/>, keyed by the key value of each column's identity.
''' </summary>
Public NotInheritable Class GroupColumnCollection
    Inherits KeyedCollection(Of Integer, DataModel.RowGroupColumn)

    ''' <summary>
    ''' Keys come from Identity.KeyValue, so two columns with the same key value cannot both be
    ''' held; the second Add throws ArgumentException.
    ''' </summary>
    Protected Overloads Overrides Function GetKeyForItem(item As DataModel.RowGroupColumn) As Integer

        Return item.Identity.KeyValue

    End Function

#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub

#End Region


End Class
End Namespace
