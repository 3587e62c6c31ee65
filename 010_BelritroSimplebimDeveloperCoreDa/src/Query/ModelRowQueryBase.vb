' Base for row queries over a model, where subclasses supply normalized and optimized forms,
' cloning and serialization. Subclasses also fill in the allowed tables and query items. Each read
' of AllowedTables or QueryItems creates a new collection, passes it to the subclass hook and
' returns a read-only wrapper. As a result, every read reflects the current state and callers
' cannot modify what they get back. Subclasses raise QueryItemAdded through HandleQueryAdded.
Namespace Query
Public MustInherit Class ModelRowQueryBase
    Inherits ModelQueryBase

#Region " Constructor "

    Public Sub New(ByVal targetModel As DataModel.Model)
        MyBase.New(targetModel)

    End Sub

#End Region

#Region " Overrides "

    Public MustOverride Function GetNormalizedQuery(ByVal model As DataModel.Model) As ModelRowQueryBase

    Public MustOverride Function GetOptimizedQuery(ByVal model As DataModel.Model) As ModelRowQueryBase

    ''' <summary>
    ''' The collection is passed ByRef, so an override that assigns a new collection changes what
    ''' AllowedTables returns; otherwise it adds to the given one.
    ''' </summary>
    Protected Friend MustOverride Sub AddAllowedTables(ByRef tables As TableCollection)

    ''' <summary>
    ''' Same ByRef contract as AddAllowedTables, applied to the list that QueryItems wraps.
    ''' </summary>
    Protected Friend MustOverride Sub AppendQueryItems(ByRef items As List(Of QueryItemBase))

    Public MustOverride Function Clone() As ModelRowQueryBase

    Friend MustOverride Sub AppendToStreamAsSubSection(ByVal section As Serialization.StreamSectionWriter)

#End Region

#Region " Properties "

    Public ReadOnly Property AllowedTables As TableReadOnlyCollection
        Get
            Dim result As TableCollection

            result = New TableCollection()

            AddAllowedTables(result)

            Return result.AsReadOnly()
        End Get
    End Property

    Public ReadOnly Property QueryItems As System.Collections.ObjectModel.ReadOnlyCollection(Of Query.QueryItemBase)
        Get
            Dim result As List(Of QueryItemBase)

            result = New List(Of QueryItemBase)()

            AppendQueryItems(result)

            Return result.AsReadOnly()
        End Get
    End Property

#End Region

#Region " Events "

    Friend Event QueryItemAdded(ByVal sender As ModelRowQueryBase, ByVal e As ModelRowQueryItemAddedEventArgs)

    ''' <summary>
    ''' The sender is always this query; because the event is Friend, only code in the same assembly
    ''' can subscribe.
    ''' </summary>
    Protected Sub HandleQueryAdded(item As QueryItemBase)
        RaiseEvent QueryItemAdded(Me, New ModelRowQueryItemAddedEventArgs(item))
    End Sub

#End Region

End Class
End Namespace
