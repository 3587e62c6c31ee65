' Keeps a named group of distinct references, added one by one with a duplicate check or replaced
' as a whole list. Equality and hashing use only the group name, so two groups with the same name
' are treated as one regardless of their references.
Option Strict On
Option Explicit On
Option Infer On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace ReferenceGroups

    Friend Class ReferenceGroup

        Private groupNameValue As String
        Private referenceList As New List(Of ReferenceValue)

        Friend Sub New(ByVal name As String)
            groupNameValue = name
        End Sub

        Friend ReadOnly Property GroupName As String
            Get
                Return groupNameValue
            End Get
        End Property

        Friend Sub AddReference(ByVal value As ReferenceValue)
            ' The duplicate test relies on ReferenceValue equality via List.Contains.
            If Not Me.References.Contains(value) Then
                Me.References.Add(value)
            End If
        End Sub

        ''' <summary>
        ''' Exposes the stored list directly, so callers can change it without the duplicate check.
        ''' </summary>
        Friend ReadOnly Property References As List(Of ReferenceValue)
            Get
                Return referenceList
            End Get
        End Property

        Friend Sub SetReferences(ByVal value As List(Of ReferenceValue))
            ' Stores the caller's list as is, with no deduplication.
            referenceList = value
        End Sub

        Public Overrides Function GetHashCode() As Integer
            ' Whitespace-only names hash to 0 too. Because equal names always give equal hashes,
            ' this stays consistent with Equals.
            If String.IsNullOrWhiteSpace(Me.GroupName) Then
                Return 0
            End If
            Return Me.GroupName.GetHashCode()
        End Function

        Public Overrides Function Equals(ByVal o As Object) As Boolean
            If o Is Nothing Then
                Return False
            End If
            If Not TypeOf o Is ReferenceGroup Then
                Return False
            End If

            Dim x = CType(o, ReferenceGroup)
            ' Only the names are compared, and VB's = treats Nothing and "" as equal.
            If Me.GroupName = x.GroupName Then
                Return True
            End If
            Return False
        End Function

    End Class

End Namespace
