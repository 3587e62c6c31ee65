Namespace Query
    ''' <summary>
    ''' Defines a Query against rows of a DataModel.
    ''' </summary>
    Public NotInheritable Class ModelRowQuery
        Inherits ModelQueryBase


        ''' <summary>
        ''' Writes the ModelRowQuery to the specific StreamSectionWriter.
        ''' </summary>
        ''' <param name="writer">The StreamSectionWriter to write this ModelRowQuery to.</param>
        Friend Sub WriteToStream(ByVal writer As Serialization.StreamSectionWriter)
            ' The item count is written before the items so a reader knows how many follow. Items
            ' are written in insertion order.
            writer.WriteInt32(Me._queryItems.Count)
            For Each item In Me._queryItems
                item.AppendToStreamAsSubSection(writer)
            Next
        End Sub
        ''' <summary>
        ''' Adds a QueryItem to the ModelRowQuery.
        ''' </summary>
        ''' <param name="item">QueryItem to add to the ModelRowQuery.</param>
        Public Sub AddQueryItem(ByVal item As QueryItemBase)
            ' Items are only ever added, so the flags below can only turn on and never need
            ' resetting.
            Me._queryItems.Add(item)
            If TypeOf (item) Is RowQueryItem Then
                Me._hasRowQueryItem = True
            ElseIf TypeOf (item) Is TableQueryItem Then
                Me._hasTableQueryItem = True
            End If
        End Sub
        Private _queryItems As New Generic.List(Of Query.QueryItemBase)
        Private _hasRowQueryItem, _hasTableQueryItem As Boolean

        ''' <summary>
        ''' Gets the read-only collection of QueryItems in this ModelRowQuery.
        ''' </summary>
        Public ReadOnly Property QueryItems As ObjectModel.ReadOnlyCollection(Of QueryItemBase)
            Get
                Return Me._queryItems.AsReadOnly
            End Get
        End Property

        ''' <summary>
        ''' Checks whether this ModelRowQuery is completely build and valid.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                ' Only row or table query items make the query complete. Any number of other items
                ' on their own leaves it invalid.
                If Me._hasRowQueryItem OrElse Me._hasTableQueryItem Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        ''' <summary>
        ''' Gets the information whether the ModelRowQuery in this RowProvider is invalid.
        ''' </summary>
        Public ReadOnly Property IsInvalidMessage As String
            Get
                ' Returns an empty string exactly when IsValid is True. The empty-list check comes
                ' first so that case gets its own message.
                If Me._queryItems.Count = 0 Then
                    Return "No query item specified"
                ElseIf Me._hasRowQueryItem Then
                    Return String.Empty
                ElseIf Me._hasTableQueryItem Then
                    Return String.Empty
                Else
                    Return "No TableQueryItem specified"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets a collection of Tables specified by TableQueryItems and ClassificationQueryItems.
        ''' </summary>
        ''' <returns>Readonly collection of Tables specified by TableQueryItems and ClassificationQueryItems.</returns>
        Public ReadOnly Property AllowedTables As TableReadOnlyCollection
            Get
                ' Rebuilt on every read. Each table appears once, in query item order. Item types
                ' not handled below add nothing, and a query without table items yields an empty
                ' collection.
                Dim cTables As New TableCollection
                Dim oTable As DataModel.Table
                For Each item As QueryItemBase In Me._queryItems
                    If TypeOf (item) Is TableIdentityQueryItem Then
                        ' The Nothing check below skips identities the model's table lookup does
                        ' not resolve.
                        oTable = CType(CType(Me.TargetModel, DataModel.Model).Tables, DataModel.ModelTableCollection).Item(CType(item, TableIdentityQueryItem).Identity)
                        If oTable IsNot Nothing AndAlso cTables.Contains(oTable) = False Then cTables.Add(oTable)
                    ElseIf TypeOf (item) Is TableInstanceQueryItem Then
                        oTable = CType(item, TableInstanceQueryItem).Table
                        If oTable IsNot Nothing AndAlso cTables.Contains(oTable) = False Then cTables.Add(oTable)
                    ElseIf TypeOf (item) Is TableClassificationQueryItem Then
                        ' Each classification item scans every table of the model, so the cost
                        ' grows with tables times classification items.
                        For Each table As DataModel.Table In CType(CType(Me.TargetModel, DataModel.Model).Tables, DataModel.ModelTableCollection)
                            If CType(table.Classifications, Identification.TableClassificationCollection).Contains(CType(item, TableClassificationQueryItem).Classification) Then
                                If cTables.Contains(table) = False Then cTables.Add(table)
                            End If
                        Next
                    End If
                Next
                Return New TableReadOnlyCollection(cTables)
            End Get
        End Property
    End Class
End Namespace
