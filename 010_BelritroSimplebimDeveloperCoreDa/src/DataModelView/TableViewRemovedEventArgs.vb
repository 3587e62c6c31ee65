' Event data for a removed table view, holding only its key and whether it was filtered in,
' because the constructor receives no TableView object.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace DataModelView

    Public Class TableViewRemovedEventArgs

        Inherits EventArgs


        Friend Sub New(tableKey As Identification.TableKey, wasFilteredIn As Boolean)
            _TableKey = tableKey
            _WasFilteredIn = wasFilteredIn
        End Sub

        Public ReadOnly Property TableKey As Identification.TableKey


        Public ReadOnly Property WasFilteredIn As Boolean

    End Class
End Namespace
