Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel
' Written for part 010 from the callers: the appearance collections' writers keep the appearances the
' saved models use (Appearance3DCollection.Serialize, Appearance2DCollection.Write), and ReferenceGeometry2D
' tells its models that a 2D actor was deleted (HandleActorDelete).
Partial Public NotInheritable Class Model

    ''' <summary>True when the model, one of its tables or rows, or a row's node overrides use the appearance.</summary>
    Friend Function Uses(ByVal appearance As Appearance3D) As Boolean
        Dim nodeAppearance As Appearance3D = Nothing
        If HasAppearance3DOverride AndAlso Appearance3DOverride Is appearance Then Return True
        For Each table As Table In Tables
            If table.HasAppearance3DOverride AndAlso table.Appearance3DOverride Is appearance Then Return True
            For Each row As Row In table.Rows
                If row.HasAppearance3DOverride AndAlso row.Appearance3DOverride Is appearance Then Return True
                If row.HasAppearance3DNodeOverride Then
                    For Each nodeKey As Geometry3DNodeKey In row.Appearance3DNodeOverride
                        If row.Appearance3DNodeOverride.TryGetValue(nodeKey, nodeAppearance) AndAlso nodeAppearance Is appearance Then Return True
                    Next
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>The 2D form of <see cref="Uses"/>.</summary>
    Friend Function UsesAppearance2D(ByVal appearance As Appearance2D) As Boolean
        Dim nodeAppearance As Appearance2D = Nothing
        If HasAppearance2DOverride AndAlso Appearance2DOverride Is appearance Then Return True
        For Each table As Table In Tables
            If table.HasAppearance2DOverride AndAlso table.Appearance2DOverride Is appearance Then Return True
            For Each row As Row In table.Rows
                If row.HasAppearance2DOverride AndAlso row.Appearance2DOverride Is appearance Then Return True
                If row.HasAppearance2DNodeOverride Then
                    For Each nodeKey As Geometry2DNodeKey In row.Appearance2DNodeOverride
                        If row.Appearance2DNodeOverride.TryGetValue(nodeKey, nodeAppearance) AndAlso nodeAppearance Is appearance Then Return True
                    Next
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>A 2D actor deleted from the reference geometry: every row of this model referencing it drops it.</summary>
    Friend Sub RemoveActor(ByVal actor As Actor2D)
        For Each row As Row In New List(Of Row)(GetRowsReferencingActor2D(actor.Key))
            row.ReferenceGeometry2D.RemoveActor(actor.Key)
        Next
    End Sub

End Class
End Namespace
