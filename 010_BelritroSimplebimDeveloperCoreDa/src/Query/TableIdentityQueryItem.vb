' Selects tables by a set of identities that the constructors collect into a hash set, dropping
' duplicates. Tables resolves that set against a model, serialization writes it as a count
' followed by key values, and equality compares sets regardless of order.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports System.Collections.ObjectModel

Namespace Query

  Public NotInheritable Class TableIdentityQueryItem
    Inherits TableQueryItem

#Region " Fields "
    Private identitySet As HashSet(Of IdentityBase)
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Duplicate items collapse into one entry; TrimExcess then drops spare capacity, since nothing
    ''' adds to the set after construction.
    ''' </summary>
    Public Sub New(items As IEnumerable(Of IdentityBase))
      MyBase.New()

      identitySet = New HashSet(Of IdentityBase)
      For Each n As IdentityBase In items
        identitySet.Add(n)
      Next
      identitySet.TrimExcess()
    End Sub
    ''' <summary>
    ''' count only presizes the set; every item is still read, and no trimming follows.
    ''' </summary>
    Public Sub New(items As IEnumerable(Of IdentityBase), count As Integer)
      MyBase.New()

      identitySet = New HashSet(Of IdentityBase)(count)
      For Each n As IdentityBase In items
        identitySet.Add(n)
      Next
    End Sub

#End Region

#Region " Methods "
    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
      '  identityIds'
      '    int - count'
      '    []int - identity ids'
      Dim ss As New StreamSectionWriter(77, section)

      ' Readers get the count first, then one Int32 key value per identity in set enumeration
      ' order.
      ss.WriteInt32(identitySet.Count)
      For Each i As IdentityBase In identitySet
        ss.WriteInt32(i.KeyValue)
      Next
      ss.Close()
    End Sub

#End Region

#Region " Properties "
    Public ReadOnly Property IdentityCount As Integer
      Get
        Return identitySet.Count
      End Get
    End Property
    Public ReadOnly Property Identities As ReadOnlyCollection(Of IdentityBase)
      Get
        ' A new list is built on every call.
        Return identitySet.ToList.AsReadOnly
      End Get
    End Property
    Public ReadOnly Property FirstIdentity As IdentityBase
      Get
        If identitySet.Count = 0 Then Return Nothing
        ' HashSet enumeration order is unspecified, so which identity comes first is not tied to
        ' insertion order.
        Return identitySet.First
      End Get
    End Property

#End Region

#Region " Overrides "
    Public Overrides Function Tables(model As Model) As TableReadOnlyCollection
      Dim t As Table = Nothing
      Dim result As TableCollection = New TableCollection
      For Each i As IdentityBase In identitySet
        ' Identities with no table in the model are skipped, and a table reached by several
        ' identities is added once.
        If model.Tables.TryGetTable(i, t) AndAlso Not result.Contains(t) Then
          result.Add(t)
        End If
      Next
      Return result.AsReadOnly
    End Function
    Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean
      If Not TypeOf other Is TableIdentityQueryItem Then Return False
      Dim ii As TableIdentityQueryItem = CType(other, TableIdentityQueryItem)
      ' Equal counts plus containment of every item means both sets hold the same identities.
      If identitySet.Count <> ii.identitySet.Count Then Return False
      For Each i As IdentityBase In identitySet
        If Not ii.identitySet.Contains(i) Then Return False
      Next
      Return True
    End Function
    Public Overrides Function Clone() As QueryItemBase
      Return New TableIdentityQueryItem(New HashSet(Of IdentityBase)(identitySet))
    End Function

#End Region

  End Class

End Namespace
