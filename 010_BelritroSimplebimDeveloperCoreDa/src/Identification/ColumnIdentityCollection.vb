' Sealed identity collection bound to a column; its constructor only passes that column to the
' base collection.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Identification

    Public NotInheritable Class ColumnIdentityCollection
        Inherits ItemIdentityCollection


        Friend Sub New(ByVal parent As ColumnBase)

            MyBase.New(parent)


        End Sub


    End Class


End Namespace
