' Pairs one IdentityKey with a dictionary from ColumnKey to IdentityKey. The constructor creates
' the dictionary empty, and callers fill it through the property.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Global.InteractInternals
    Friend Class IdentityColumnMap
        Private _identity As IdentityKey
        Private _columnIdentities As Dictionary(Of ColumnKey, IdentityKey)

        Friend ReadOnly Property Identity As IdentityKey
            Get
                Return _identity
            End Get
        End Property

        ''' <summary>
        ''' Returns the live dictionary rather than a copy, so edits made through it change this
        ''' map.
        ''' </summary>
        Friend ReadOnly Property ColumnIdentities As Dictionary(Of ColumnKey, IdentityKey)
            Get
                Return _columnIdentities
            End Get
        End Property

        Friend Sub New(tbk As IdentityKey)
            Me._columnIdentities = New Dictionary(Of ColumnKey, IdentityKey)()
            Me._identity = tbk
        End Sub
    End Class
End Namespace
