Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    ''' <summary>
    ''' The members every table row collection provides and TableRowCollection's other pieces call
    ''' (AddInternal, RemoveInternal, the indexers, Contains, Count, ...): written from the members the
    ''' full-access, memory-stream, write-once and read-only collections override.
    ''' </summary>
    Partial Public MustInherit Class TableRowCollection

        Protected MustOverride Function AddInternal() As Row
        Protected MustOverride Function AddInternal(sourceRow As Row) As Row
        Protected MustOverride Function AddInternal(keyValue As Integer) As Row

        ''' <summary>
        ''' A row for a 3D actor. The collections override this one or the ActorKey one; each
        ''' hands on to the other under the same key value.
        ''' </summary>
        Protected Overridable Function AddInternal(ByRef actorKey As Actor3DKey) As Row
            Dim key As New ActorKey(actorKey.Value)
            Return AddInternal(key)
        End Function

        Protected Overridable Function AddInternal(ByRef actorKey As ActorKey) As Row
            Dim key As New Actor3DKey(actorKey.Value)
            Return AddInternal(key)
        End Function

        Friend MustOverride Function RemoveInternal(key As RowKey) As Boolean
        Friend MustOverride Sub RemoveRowFromInternalCollection(item As Row)

        Public MustOverride ReadOnly Property AsReadOnly() As ObjectModel.ReadOnlyCollection(Of Row)
        Public MustOverride Sub Clear()
        Public MustOverride ReadOnly Property Contains(key As RowKey) As Boolean
        Public MustOverride ReadOnly Property Count() As Integer
        Public MustOverride Function First() As Row
        Default Public MustOverride ReadOnly Property Item(key As RowKey) As Row
        Default Friend MustOverride ReadOnly Property Item(rowKeyValue As Integer) As Row
        Public MustOverride Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
        Public MustOverride Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator

    End Class

End Namespace
