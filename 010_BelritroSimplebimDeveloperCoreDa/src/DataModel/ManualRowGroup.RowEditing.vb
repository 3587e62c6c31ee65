Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    ''' <summary>
    ''' Row group whose rows are chosen explicitly with AddRow, AddRows, SetRows, RemoveRow(s) and
    ''' ClearRows. The refresh, parent-change and child-change hooks below all return at once, so
    ''' the rows stay exactly as they were set.
    ''' </summary>
    <DebuggerDisplay("ManualRowGroup, Name = {name}")>
    Public Class ManualRowGroup

        Inherits RowGroupBase

#Region " Constructors "

        ''' <summary>
        ''' Creates a new Data Model Row Group and attaches it to a Data Model.
        ''' </summary>
        ''' <param name="name">Row Group name</param>
        ''' <param name="model">Data Model the row is attached to</param>
        ''' <remarks>The created Row Group will not be a member of any Row Group hierarchy.</remarks>
        Public Sub New(name As String, model As Model)
            ' The base receives Nothing as classification.
            MyBase.New(name, Nothing, model)
        End Sub

        ''' <summary>
        ''' Creates a new Data Model Row Group, and attaches it to a Data Model.
        ''' </summary>
        ''' <param name="name">Row Group name</param>
        ''' <param name="classification">Row Group classification</param>
        ''' <param name="model">Data Model the row group is attached to</param>
        ''' <remarks>The created Row Group will not be a member of any Row Group hierarchy.</remarks>
        Public Sub New(name As String, classification As ClassificationBase, model As Model)
            MyBase.New(name, classification, model)
        End Sub

        ''' <summary>
        ''' Creates a new Data Model Row Group, adds it to the group collection of a parent object, and attaches it to a Data Model.
        ''' </summary>
        ''' <param name="parent">Parent group collection to add the created group to</param>
        ''' <param name="name">Name of the Row Group</param>
        ''' <param name="classification">Row Group classification</param>
        ''' <param name="model">Data Model the row group is attached to</param>
        ''' <remarks>
        ''' The group will be added to the given <paramref name="parent">group collection</paramref>
        ''' using its <seealso cref="ModelRowGroupCollection.Add(RowGroupBase)">Add</seealso> method, i.e. it will become a direct child of the owner object of the group collection.
        ''' </remarks>
        Friend Sub New(parent As ModelRowGroupCollection, name As String, classification As ClassificationBase, model As Model)
            MyBase.New(parent, name, classification, model)
        End Sub

        ''' <summary>
        ''' Creates a new Data Model Row Group, adds it to the group collection of a parent object, and attaches it to a Data Model.
        ''' </summary>
        ''' <param name="parent">Parent group collection to add the created group to</param>
        ''' <param name="name">Name of the Row Group</param>
        ''' <param name="model">Data Model the group is attached to</param>
        ''' <remarks>
        ''' The group will be added to the given <paramref name="parent">group collection</paramref> using its <seealso cref="ModelRowGroupCollection.Add(RowGroupBase)">Add</seealso> method, i.e. it will become a direct child of the owner object of the group collection.
        ''' </remarks>
        Friend Sub New(parent As ModelRowGroupCollection, name As String, model As Model)
            MyBase.New(parent, name, Nothing, model)
        End Sub

#End Region

#Region " Serialization "

        Protected Overrides Sub AppendChildToStream(section As StreamSectionWriter)

            ' Rows are written into a child section of the given section, tagged with byte 32. The
            ' layout is the row count, then for each row its index followed by its key value, in
            ' RowsInternal order. Changing the tag, the order or the field types changes the
            ' stream format.
            Dim writer As New StreamSectionWriter(CByte(32), section)
            ' The count comes first so the number of index/key pairs that follow is known. An
            ' empty group writes only a zero count.
            writer.Write(RowsInternal.Count)

            Dim r As Row
            For Each r In RowsInternal
                writer.Write(r.TableKeyValue)
                writer.Write(r.KeyValue)
            Next
            writer.Close()

        End Sub

        ''' <summary>
        ''' A manual group does no preparation before being replaced.
        ''' </summary>
        Protected Overrides Sub HandlePrepareReplace(other As RowGroupBase)
            Return
        End Sub

#End Region

#Region " Properties "

        Public Overrides ReadOnly Property GroupType As RowGroupType
            Get
                Return RowGroupType.Manual
            End Get
        End Property

        ''' <summary>
        ''' Rows are held directly by this group rather than derived.
        ''' </summary>
        Public Overrides ReadOnly Property CanHaveLocalRows As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanFilterChildGroups As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region " Rows "

        Public Function AddRow(item As Row) As Boolean
            Return AddRowInternal(item)
        End Function

        Public Function AddRows(items As IEnumerable(Of Row)) As RowReadOnlyCollection
            ' Returns the result of AddRowsInternal as a read-only view.
            Return AddRowsInternal(items).AsReadOnly
        End Function

        ''' <summary>
        ''' Same as the public overload, but passes removedRows through to AddRowsInternal.
        ''' </summary>
        Friend Function AddRows(items As IEnumerable(Of Row), removedRows As RowGroupsRemovedRows) As RowReadOnlyCollection
            Return AddRowsInternal(items, removedRows).AsReadOnly
        End Function

        ''' <summary>
        ''' The items are copied into a new RowCollection before SetRowsInternal runs, so the
        ''' sequence is fully enumerated before any row changes. A lazily evaluated source that
        ''' reads this group still sees the old rows. Passing Nothing throws NullReferenceException
        ''' in the For Each.
        ''' </summary>
        Public Sub SetRows(items As IEnumerable(Of Row))
            Dim collection As New RowCollection
            For Each r As Row In items
                collection.Add(r)
            Next
            SetRowsInternal(collection, False)
        End Sub

        Public Function RemoveRow(item As Row) As Boolean
            Return RemoveRowInternal(item)
        End Function

        Public Function RemoveRows(items As IEnumerable(Of Row)) As RowReadOnlyCollection
            Return RemoveRowsInternal(items)
        End Function

        Public Sub ClearRows()
            ClearRowsInternal()
        End Sub

        Protected Overrides Sub UpdateRowsIfNeeded()
            'Manual group will not update its rows if requested.
            Return
        End Sub

#End Region

#Region " Update Child Relations "

        ''' <summary>
        ''' Handles change of group parent.
        ''' </summary>
        ''' <remarks>Not relevant for <see cref="ManualRowGroup">manual groups</see>.</remarks>
        Friend Overrides Sub HandleParentGroupChanged()
            'Not relevant for manual groups.
            Return
        End Sub

        Protected Overrides Sub HandleChildGroupAdded(item As RowGroupBase)
            'Not relevant for manual groups as their rows
            'are predefined and not updated by child groups.
            Return
        End Sub

        Protected Overrides Sub HandleChildGroupRemoved(item As RowGroupBase)
            'Not relevant for manual groups as their rows
            'are predefined and not updated by child groups.
            Return
        End Sub

        Protected Overrides Sub HandleBaseDisposing()
            'Not relevant for manual groups as their rows
            'are predefined and not updated by child groups.
            Return
        End Sub

#End Region

    End Class

End Namespace
