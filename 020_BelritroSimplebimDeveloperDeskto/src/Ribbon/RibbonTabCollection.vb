' Stores ribbon tabs in order, indexed by each tab's Key; adding a tab whose key is already
' present throws ArgumentException.
Namespace Ribbon
    Public Class RibbonTabCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, RibbonTab)

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As RibbonTab) As String
            Return item.Key
        End Function

    End Class
End Namespace
