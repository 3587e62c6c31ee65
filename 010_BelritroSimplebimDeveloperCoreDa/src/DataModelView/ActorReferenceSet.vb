' Written for the build from its callers (ModelView.ClassificationAndRowViewEvents.vb: OnRowViewAdded/OnRowViewRemoved and IsActorReferenced):
' the actors of a model view's rows, each with the row view that references it (its mother row).
Namespace DataModelView

    Friend NotInheritable Class ActorReferenceSet

        ''' <summary>Actor key value -> key value of the row view that references the actor.</summary>
        Private ReadOnly _motherRows As New Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' Records the row view as the one that references the actor, unless another row view
        ''' already does. Returns True when the actor is referenced by this row view.
        ''' </summary>
        Friend Function Add(ByVal actorKeyValue As Integer, ByVal rowKeyValue As Integer) As Boolean
            Dim current As Integer
            If _motherRows.TryGetValue(actorKeyValue, current) Then Return current = rowKeyValue
            _motherRows.Add(actorKeyValue, rowKeyValue)
            Return True
        End Function

        ''' <summary>True when the row view with this key value references an actor of the set.</summary>
        Friend Function Contains(ByVal rowKeyValue As Integer) As Boolean
            Return _motherRows.ContainsValue(rowKeyValue)
        End Function

    End Class

End Namespace
