' Event data for a classification added to or removed from a table view; a single Boolean records
' the direction, and ClassificationWasRemoved is always its negation, so exactly one of the two is
' True.
Namespace DataModelView

    Public NotInheritable Class TableViewClassificationEventArgs

        Inherits EventArgs


        Public Sub New(classification As Identification.ClassificationBase, table As TableView, added As Boolean)
            MyBase.New
            Me._Classification = classification
            Me._Table = table
            Me._ClassificationWasAdded = added
        End Sub


        Public ReadOnly Property Classification As Identification.ClassificationBase


        Public ReadOnly Property Table As TableView


        Public ReadOnly Property ClassificationWasAdded As Boolean


        Public ReadOnly Property ClassificationWasRemoved As Boolean
            Get
                Return Not Me.ClassificationWasAdded
            End Get
        End Property

    End Class

End Namespace
