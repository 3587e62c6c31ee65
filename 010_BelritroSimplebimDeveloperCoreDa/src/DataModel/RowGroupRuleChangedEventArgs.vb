' Carries the rule-based row group whose rule changed to event handlers; only code in this
' assembly can create it.
Namespace DataModel
    Public Class RowGroupRuleChangedEventArgs
        Inherits System.EventArgs

        Private ReadOnly _group As RuleBasedRowGroup

        Friend Sub New(group As RuleBasedRowGroup)
            _group = group
        End Sub

        Public ReadOnly Property Group As RuleBasedRowGroup
            Get
                Return _group
            End Get
        End Property
    End Class
End Namespace
