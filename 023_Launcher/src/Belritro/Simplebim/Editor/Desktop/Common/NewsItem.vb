' Written for the launcher from its callers (no part holds it): one news entry as the launcher
' reads it from and writes it to the settings file.
Namespace Belritro.Simplebim.Editor.Desktop.Common

    Public Enum NewsItemUrgency
        Normal
        High
        Critical
    End Enum

    Public Class NewsItem

        Public Sub New(ByVal id As Integer, ByVal caption As String, ByVal body As String, ByVal created As DateTime, ByVal urgency As NewsItemUrgency)
            Me.ID = id
            Me.Caption = caption
            Me.Body = body
            Me.Created = created
            Me.Urgency = urgency
        End Sub

        Public ReadOnly Property ID As Integer
        Public ReadOnly Property Caption As String
        Public ReadOnly Property Body As String
        Public ReadOnly Property Created As DateTime
        Public ReadOnly Property Urgency As NewsItemUrgency
        Public Property IsClosed As Boolean

    End Class

End Namespace
