' Gathers the inputs for solving candidates: an optional table filter, a list of referenced
' identities and an optional target table identity. Each public constructor first calls the
' private one, which sets both optional parts to Nothing and creates an empty list, then fills in
' only what it was given. The Has properties tell a caller which inputs were set.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Query
Public NotInheritable Class CandidateSolver


#Region "Constructors/Destructors"

    Public Sub New(ByVal tableFilter As TableQueryItem)
        Me.New()

        Me.TableFilter = tableFilter
    End Sub

    Public Sub New(referencedIdentity As IdentityBase, levels As Integer)
        Me.New()

        Dim i As Integer = 1
        ' The same identity is added once per level: levels 3 gives a list of three equal entries,
        ' while levels 0 or below leaves the list empty.
        For i = 1 To levels
            ReferencedIdentities.Add(referencedIdentity)
        Next
    End Sub

    Public Sub New(referencedIdentity As IdentityBase, targetTableIdentity As IdentityBase)
        Me.New()

        Me.ReferencedIdentities.Add(referencedIdentity)
        Me.TargetTableIdentity = targetTableIdentity
    End Sub

    Public Sub New(referencedIdentities As Generic.List(Of IdentityBase))
        Me.New()

        ' The caller's list replaces the empty one made by the private constructor and is kept by
        ' reference, so later changes to it by the caller show here too.
        Me.ReferencedIdentities = referencedIdentities
    End Sub


    ''' <summary>
    ''' Private overload of the standard constructor is
    ''' used to initialize some common default values.
    ''' </summary>
    Private Sub New()
        Me.TargetTableIdentity = Nothing
        Me.TableFilter = Nothing

        Me.ReferencedIdentities = New Generic.List(Of IdentityBase)
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property HasTableFilter As Boolean
        Get
            Return Not TableFilter Is Nothing
        End Get
    End Property

    Public Property TableFilter As TableQueryItem

    Public ReadOnly Property HasReferencedIdentities As Boolean
        Get
            Return Me.ReferencedIdentities.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Only the reference is read-only; entries can still be added or removed through it.
    ''' </summary>
    Public ReadOnly Property ReferencedIdentities As Generic.List(Of IdentityBase)


    Public ReadOnly Property HasTargetTableIdentity As Boolean
        Get
            Return Not TargetTableIdentity Is Nothing
        End Get
    End Property

    Public Property TargetTableIdentity As IdentityBase

#End Region

End Class
End Namespace
