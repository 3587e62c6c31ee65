' Holds the settings for expanding a sample: the kind of expansion, the column identities it
' applies to and an optional row-view filter. AddColumnIdentity adds an identity only when no
' identity with the same key is already present. The Has properties give quick checks on the
' identities and the filter.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Query

Public NotInheritable Class SampleExpander

    Public Sub New(expansionType As SampleExpansionType)
        ' Passing Nothing makes the identity set start empty.
        MyClass.New(expansionType, Nothing)
    End Sub

    Public Sub New(expansionType As SampleExpansionType, columnIdentity As IdentityBase)

        MyBase.New
        Me.ExpansionType = expansionType
        Me.ColumnIdentities = New IdentityCollection
        If Not columnIdentity Is Nothing Then
            Me.ColumnIdentities.Add(columnIdentity)
        End If


    End Sub

    ''' <summary>
    ''' Returns False and leaves the set unchanged when an identity with the same key is already
    ''' present. Otherwise it adds the item and returns True.
    ''' </summary>
    Public Function AddColumnIdentity(item As IdentityBase) As Boolean

        If Me.ColumnIdentities.Contains(item.Key) Then
            Return False
        End If
        Me.ColumnIdentities.Add(item)
        Return True

    End Function

    Public Property ExpansionType As SampleExpansionType

    Public ReadOnly Property HasColumnIdentities As Boolean
        Get
            Return Me.ColumnIdentities.Count > 0
        End Get
    End Property
    Public ReadOnly Property ColumnIdentities As IdentityCollection

    ''' <summary>
    ''' True once a filter is assigned. It starts unset, so it is False until then.
    ''' </summary>
    Public ReadOnly Property HasRowViewFilter As Boolean
        Get
            Return Not Me.RowViewFilter Is Nothing
        End Get
    End Property
    Public Property RowViewFilter As RowViewQueryItem

End Class

End Namespace
