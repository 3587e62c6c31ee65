' Holds ribbon tools that are looked up by each tool's own Key instead of by position.
Imports System.Collections.ObjectModel
Namespace Ribbon
    Public Class RibbonToolCollection
        Inherits KeyedCollection(Of String, RibbonToolBase)
        Sub New()
            ' Keys ignore case, so "Save" and "SAVE" count as the same key.
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(item As RibbonToolBase) As String
            Return item.Key
        End Function

    End Class
End Namespace
