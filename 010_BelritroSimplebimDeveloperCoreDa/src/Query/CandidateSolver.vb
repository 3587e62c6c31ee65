' Holds the criteria used to find candidate rows: an optional table filter, a list of referenced
' identities and an optional target table identity. Each constructor calls Clear first, which sets
' the table filter and target to Nothing and the list to an empty one, and then fills only the
' criteria it takes. The Has properties report which criteria are present. The table filter and
' target can still be replaced later through their setters.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace Query


    Public NotInheritable Class CandidateSolver

        Public Sub New(ByVal tableFilter As TableQueryItem)
            Me.Clear()
            Me.TableFilter = tableFilter
        End Sub

        ''' <summary>
        ''' Adds the same identity once per level, so levels 3 gives a list of three identical
        ''' entries. With zero or a negative value the loop does not run, the list stays empty and
        ''' HasReferencedIdentities is False.
        ''' </summary>
        Public Sub New(ByVal referencedIdentity As IdentityBase, ByVal levels As Integer)
            Me.Clear()
            For i As Integer = 1 To levels
                Me._ReferencedIdentities.Add(referencedIdentity)
            Next
        End Sub

        Public Sub New(ByVal referencedIdentity As IdentityBase, ByVal targetTableIdentity As IdentityBase)
            Me.Clear()
            Me._ReferencedIdentities.Add(referencedIdentity)
            Me._TargetTableIdentity = targetTableIdentity
        End Sub

        ''' <summary>
        ''' Stores the caller's list itself, so later changes on either side are seen by both. If
        ''' Nothing is passed, HasReferencedIdentities throws NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal referencedIdentities As List(Of IdentityBase))
            Me.Clear()
            Me._ReferencedIdentities = referencedIdentities
        End Sub

        Private Sub Clear()
            Me._TableFilter = Nothing
            Me._ReferencedIdentities = New List(Of IdentityBase)
            Me._TargetTableIdentity = Nothing
        End Sub

        Private _TableFilter As TableQueryItem

        Public ReadOnly Property HasTableFilter As Boolean
            Get
                Return Me._TableFilter IsNot Nothing
            End Get
        End Property

        Public Property TableFilter As TableQueryItem
            Get
                Return Me._TableFilter
            End Get
            Set(value As TableQueryItem)
                Me._TableFilter = value
            End Set
        End Property

        Private _ReferencedIdentities As List(Of IdentityBase)

        Public ReadOnly Property HasReferencedIdentities As Boolean
            Get
                Return Me._ReferencedIdentities.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Returns the live list, not a copy; adding to it changes this solver's criteria.
        ''' </summary>
        Public ReadOnly Property ReferencedIdentities As List(Of Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase)
            Get
                Return Me._ReferencedIdentities
            End Get
        End Property

        Private _TargetTableIdentity As IdentityBase

        Public ReadOnly Property HasTargetTableIdentity As Boolean
            Get
                Return Me._TargetTableIdentity IsNot Nothing
            End Get
        End Property

        Public Property TargetTableIdentity As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase
            Get
                Return Me._TargetTableIdentity
            End Get
            Set(value As IdentityBase)
                Me._TargetTableIdentity = value
            End Set
        End Property


    End Class

End Namespace
