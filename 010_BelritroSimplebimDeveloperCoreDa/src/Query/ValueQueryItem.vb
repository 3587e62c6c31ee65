' Base for row query items that refer to zero or more columns by identity. Constructors copy the
' given identities into a private list. ColumnIdentity exposes the first identity and
' ColumnIdentities a read-only view. AppendColumnIdentitiesToStream writes the count and then each
' identity's integer KeyValue, and CopyToClone appends these identities to a clone.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
    Public MustInherit Class ValueQueryItem
        Inherits RowQueryItem

        Private _columnIdentities As List(Of IdentityBase)

        Public MustOverride ReadOnly Property ValueType As ColumnType
        
        Protected Sub New(columnIdentities As IEnumerable(Of IdentityBase))
            MyBase.New
            
            ' Copies the sequence into a new list, so later changes to the caller's collection do
            ' not affect this item.
            Me._columnIdentities = new List(Of IdentityBase)( )
            For Each columnIdentity As IdentityBase In columnIdentities
                Me._columnIdentities.Add(columnIdentity)
            Next
        End Sub

        ''' <summary>
        ''' An item without column identities.
        ''' </summary>
        Protected Sub New()
            Me.New(New IdentityBase() {})
        End Sub

        ' One column's identity: the single-identity items call the base with one identity (it went late-bound
        ' to the list form and failed the cast at run time).
        Protected Sub New(columnIdentity As IdentityBase)
            Me.New(New IdentityBase() {columnIdentity})
        End Sub

        Protected Sub AppendColumnIdentitiesToStream(section As StreamSectionWriter)
            ' The count is written first so a reader knows how many Int32 keys follow; two
            ' identities write 2 and then two keys.
            section.WriteInt32( Me._columnIdentities.Count )
            For Each columnIdentity As IdentityBase In Me._columnIdentities
                section.WriteInt32( columnIdentity.KeyValue )
            Next
        End Sub

        Public ReadOnly Property HasColumnIdentities As Boolean
            Get
                Return Me._columnIdentities.Count > 0
            End Get
        End Property

        Public ReadOnly Property ColumnIdentity As IdentityBase
            Get
                ' Returns Nothing instead of throwing when there are no identities.
                If Me._columnIdentities.Count = 0 Then Return Nothing
                Return Me._columnIdentities.First
            End Get
        End Property
        Public ReadOnly Property ColumnIdentities As ReadOnlyCollection(Of IdentityBase)
            Get 
                Return Me._columnIdentities.AsReadOnly()
            End Get
        End Property

        Protected Sub CopyToClone( clone as ValueQueryItem )
            For Each columnId As IdentityBase in Me._columnIdentities
                ' This appends rather than replaces, so a clone built with identities of its own
                ' ends up holding both sets.
                clone._columnIdentities.Add(columnId)
            Next
        End Sub
        
    End Class
End Namespace
