' Holds pick solvers keyed by Name, compared case-insensitively under the current culture, so
' "Wall" and "WALL" address the same entry and adding a second solver with such a name throws
' ArgumentException.
Imports System.Collections.ObjectModel

Namespace Query
    Public NotInheritable Class PickSolverCollection
        Inherits KeyedCollection(Of String, IPickSolver)

        Public Sub New()
            MyBase.New(StringComparer.CurrentCultureIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As IPickSolver) As String
            Return item.Name
        End Function

        Public ReadOnly Property First As IPickSolver
            Get
                Dim value As IPickSolver
                If Me.Count <> 0 Then
                    ' Index 0 is the earliest-inserted solver still present.
                    value = Me(0)
                Else
                    value = Nothing
                End If

                Return value
            End Get
        End Property

    End Class
End Namespace
