' Keyed collection of RowViewGroupColumn items, each filed under the IdentityKey of the identity
' the column was built with.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' Represents a collection of RowViewGroupColumn instances.
    ''' </summary>
    Public NotInheritable Class RowViewGroupColumnCollection
        Inherits chainedKeyedCollection(Of IdentityKey, RowViewGroupColumn)

        Public Sub New()
            MyBase.New
        End Sub

        ' __Protected__

        Protected Overrides Function getKeyForItem(item As RowViewGroupColumn) As IdentityKey
            ' Uses Identity.Key itself rather than the column's Integer Key property, which
            ' returns only that key's Value.
            Return item.Identity.Key
        End Function

    End Class

End Namespace
