' Describes how samples are expanded: an expansion type, an optional row-view filter and a set of
' column identities with no repeated keys. The Has* properties report whether a filter is set or
' any identity has been added.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query

    Public NotInheritable Class SampleExpander


        Public Sub New(ByVal expansionType As SampleExpansionType)
            ' Starts with no column identity.
            Me.New(expansionType, Nothing)
        End Sub

        Public Sub New(ByVal expansionType As SampleExpansionType, ByVal columnIdentity As IdentityBase)
            Me.ExpansionType = expansionType
            _columnIdentities = New IdentityCollection()
            ' Passing Nothing leaves ColumnIdentities empty, so HasColumnIdentities is False.
            If (Not (columnIdentity) Is Nothing) Then
                Me.ColumnIdentities.Add(columnIdentity)
            End If
        End Sub

        Public Function AddColumnIdentity(ByVal item As IdentityBase) As Boolean
            ' Duplicates are detected by Key. An identity whose key is already present is not
            ' added, and the method returns False.
            If (Not (ColumnIdentities.Contains(item.Key))) Then
                ColumnIdentities.Add(item)
                Return True
            Else
                Return False
            End If
        End Function

        Public Property ExpansionType As SampleExpansionType

        Public ReadOnly Property HasColumnIdentities As Boolean
            Get
                Return (Me.ColumnIdentities.Count > 0)
            End Get
        End Property

        Public ReadOnly Property ColumnIdentities As IdentityCollection
            Get
                Return _columnIdentities
            End Get
        End Property

        Private _columnIdentities As IdentityCollection

        Public ReadOnly Property HasRowViewFilter As Boolean
            Get
                Return Not (Me.RowViewFilter Is Nothing)
            End Get
        End Property

        Public Property RowViewFilter As RowViewQueryItem

    End Class

End Namespace
