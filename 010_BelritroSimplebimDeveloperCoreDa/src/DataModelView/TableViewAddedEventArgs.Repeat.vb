' Event data for a newly added table view, holding the view and whether it was filtered in when
' added; TableKey is read from the view on each access rather than stored.
Namespace DataModelView

    Public Class TableViewAddedEventArgs

        Inherits EventArgs


        Friend Sub New(tv As TableView, isFilteredIn As Boolean)
            MyBase.New
            Me._TableView = tv
            Me._IsFilteredIn = isFilteredIn
        End Sub


        Public ReadOnly Property TableView As TableView


        Public ReadOnly Property TableKey As Identification.TableKey
            Get
                Return Me.TableView.Key
            End Get
        End Property


        Public ReadOnly Property IsFilteredIn As Boolean

    End Class

End Namespace
