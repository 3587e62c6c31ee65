Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    ''' <summary>
    ''' Represents a table within a <see cref="Model"></see>.
    ''' </summary>
    <DebuggerDisplay("Name = {Name}")>
    Partial Public MustInherit Class Table
        Inherits ModelItemBase
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IIdentifiable

#Region "Native identity and name/description (protected members)"

        ''' <summary>
        ''' _key is the only value used for equality and hashing. s_LastTableKey is shared by
        ''' all tables and holds the highest key issued or adopted by NextTableKey.
        ''' </summary>
        Private Shared s_LastTableKey As Integer = 0
        Private Shared s_TableKeyLock As New Object()

#End Region

#Region "Identity and classifcation (internal members)"
#End Region

#Region "Appearance 3D"
#End Region

#Region "Column (shortcut) collection"


#End Region

#Region "Lazy loading support"


#End Region

#Region "ReferencedBy for this table"


#End Region

#Region "CellValueTablez that reference this table (unique list of columns using the ReferenceValue)"
        ''' <summary>
        ''' This variable references unique columns in other tables that can reference
        ''' ROWS from this table. This list is quequed as a part of the Serialize process
        ''' to STREAMS of other tables and assigned to the 
        ''' </summary>
        ''' <remarks>
        ''' This variable is different from the _registeredReferencedBy because it does not 
        ''' inside the structure exact rows which are referenced, only columns
        ''' in other tables that reference this table. E.g. Table 12 REFERENCES Table 1
        ''' If we only store the info that Table 12 REFERENCES Table 1 (on the level of 
        ''' ValueTables) we can after the deserialization of Table 12 specify a unique 
        ''' list of Columns that can reference ROW in Table 1. This info can be stored
        ''' elsewhere as it does not belongs to cells. 
        ''' If we also store info that cell Cell 21/C4 is referencing Column 3/C10. When
        ''' the table 12 is deserialized, this info can be only readed into the cell 21/C4
        ''' but as defined that cell cannot be connected elsewhere and need to be 
        ''' INTERNAL only. By storing the list of (unique) columns referenced by a column
        ''' we can will be able to make any changes on level of columns, e.g. A table 
        ''' full of cells referencing another table but all belongs to the same column 
        ''' we just need to delete that single column, and the update on the cells will
        ''' go automatically without any need to delete 1.000.000 of cells and generate
        ''' them again with the same data, formated equal to the referenced table.
        ''' </remarks>
        Private _registeredReferencedBy As Dictionary(Of Integer, HashSet(Of Integer))

#End Region

#Region "ReferenceGeometry"
        ''' <summary>
        ''' Keyed by row key value. _appearance3Ds is keyed the same way.
        ''' </summary>
        Private m_RowReferenceGeometries As Dictionary(Of Integer, RowReferenceGeometry)
#End Region

#Region "Ragtime"
#End Region

#Region "PRIVATE MEMBERS FOR THE INTERNAL IDENTITIES AND CLASSIFICATION SUPPORT"

        ''' <summary>
        ''' Keyed by the identity's KeyValue, as CheckAddIdentity looks it up.
        ''' </summary>
        Private m_RegisteredIdentityKeys As Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' It indicates if the instance was disposed or not. In that case, it only
        ''' allows to see its content. Any modification of the content is denied.
        ''' </summary>

#End Region

#Region "Abstract members"



        Friend MustOverride Function GetColumnCellEnumerator(ByVal column As ColumnBase) As IEnumerator(Of Cell)



#End Region

#Region "Table key generation"

        ''' <summary>
        ''' Hands out table keys for the whole process under one shared lock. A key of -1 asks for a
        ''' new key, one above the highest seen so far. Any other key is returned unchanged, and it
        ''' raises the counter when it is higher, so later new keys cannot collide with it. Example:
        ''' with the counter at 5, passing 9 returns 9 and sets the counter to 9, so the next -1
        ''' call yields 10. Passing 3 returns 3 and leaves the counter at 5, so a key below the
        ''' counter is not checked against keys already issued.
        ''' </summary>
        Private Shared Function NextTableKey(ByVal key As Integer) As Integer
            Dim result As Integer
            Dim value As Integer

            SyncLock s_TableKeyLock
                If (key = -1) Then
                    s_LastTableKey += 1
                    value = s_LastTableKey
                Else
                    value = key
                    If (value > s_LastTableKey) Then
                        s_LastTableKey = value
                    End If
                End If

                result = value
            End SyncLock

            Return result
        End Function

#End Region

#Region "PUBLIC INTERFACE"

        ''' <summary>
        ''' Get the unique identifier for this Table.
        ''' </summary>
        Public ReadOnly Property Key() As Identification.TableKey
            Get
                ' A new TableKey is built on every call. Unlike most members, it still works after
                ' Dispose.
                Return New Identification.TableKey(_key)
            End Get
        End Property


        ''' <summary>
        ''' Access to the Helper instance.
        ''' </summary>
        ''' <value>Represents the Helper instance.</value>
        ''' <returns>An instance of the TableHelper class.</returns>
        ''' <remarks>
        ''' The method requires the Model to be locked for reading.
        ''' </remarks>
        Public ReadOnly Property Helper() As Helpers.TableHelper
            Get
                ' Created on first access and reused afterwards.
                If (Me._helper Is Nothing) Then
                    Me._helper = New Helpers.TableHelper(Me)
                End If

                Return Me._helper
            End Get
        End Property

#End Region

#Region "CONTROL PROPERTIES AND METHODS"

        ''' <summary>
        ''' Unique key of the table.
        ''' </summary>
        ''' <remarks>
        ''' Provides access to the unique identification of the Table. Each 
        ''' instance created within any process contains unique identifier. This
        ''' unique identifier provides the ability to control the structure of the 
        ''' model but does not take part in the information of the Model.
        ''' </remarks>
        Friend ReadOnly Property TableKey() As Integer
            Get
                Return _key
            End Get
        End Property





        ''' <summary>
        ''' Retrieves the ColumnBase by the value of its key.
        ''' </summary>
        ''' <param name="keyValue">Represents the key value of the column in the column collection.</param>
        ''' <param name="column">Output variable.</param>
        ''' <returns>True if the ColumnBase exists and cause was success to retrieve it.</returns>
        Friend Function TryGetColumnByKeyValue(ByVal keyValue As Integer, ByRef column As ColumnBase) As Boolean
            Return _columns.TryGetItem(keyValue, column)
        End Function




        ''' <summary>
        ''' Retrieves the first ColumnBase that satisfy the name of the column.
        ''' </summary>
        ''' <param name="name">Represents the name of the column in the column collection.</param>
        ''' <param name="column">Output variable.</param>
        ''' <returns>True if the ColumnBase exists and cause was success to retrieve it.
        ''' </returns>
        Public Function TryGetColumnByName(ByVal name As String, ByRef column As ColumnBase) As Boolean
            ' For a null, empty or whitespace name, this returns False and leaves column
            ' unchanged.
            If (String.IsNullOrWhiteSpace(name)) Then
                Return False
            End If

            'Find the identity that represents the requested name.
            Dim cmp As String = name.Trim().ToUpper()
            ' The input is trimmed and upper-cased, but identity names are only upper-cased. Every
            ' identity of a column is checked, not just the source identity, and the first match
            ' in column order wins. ToUpper uses the current culture.
            Dim gotIt As Boolean = False
            For Each col As ColumnBase In Me.Columns
                For Each iid As IdentityBase In col.Identities
                    'check if the name is identical with the col.Name
                    If (iid.Name.ToUpper() = cmp) Then
                        column = col
                        gotIt = True
                        Return gotIt
                    End If
                Next
            Next 'Column

            'Column not resolved
            Return False
        End Function

#End Region

#Region "UpdateReferences support"

        ''' <summary>
        ''' Provides a preprocessing step when new <see cref="ColumnBase"/> instance was added
        ''' to the table but before identities of the instance were committed.
        ''' </summary>
        ''' <param name="item">Represents the newly added <see cref="ColumnBase"/></param>
        ''' <remarks>
        ''' For example, a <see cref="ReferencedByColumn"/> does not have its
        ''' <see cref="ItemIdentityCollection"/> empty after its creation and you need
        ''' to wait to the time when its identities are filled with correct values before
        ''' you can add it to internal collections and hash tables. 
        ''' <para>The base implementation of this method does nothing.</para>
        ''' </remarks>
        Friend Overridable Sub ColumnAdded(ByVal item As ColumnBase)
        End Sub

        ''' <summary>
        ''' The base implementation does nothing.
        ''' </summary>
        Friend Overridable Sub CommitReferenceValueList(ByVal item As Cell, ByVal value As CellValues.ReferenceValueList)
        End Sub

#End Region

#Region "Queries"





        Public ReadOnly Property ReferencedByCount() As Integer
            Get
                ' Returns 0 without touching the collection while the flag is off.
                If (Not Me.AllowReferencedBy) Then
                    Return 0
                Else
                    Return Me.RowsReferencedBy.FragmentCount
                End If
            End Get
        End Property

        Public Sub DeflateReferencedBy()
            ' Does nothing while AllowReferencedBy is off. ReferenceDimensionsBy and
            ' HasReferencedBy follow the same rule.
            If (_allowReferencedBy) Then
                _referencedBy.DeflateAll()
            End If
        End Sub

        Friend ReadOnly Property RowsReferencedBy() As ReferencedByIndexes.FragmentDictionary
            Get
                Return _referencedBy
            End Get
        End Property

        Friend Sub ReferenceDimensionsBy(ByVal relatorRow As Row)
            If (_allowReferencedBy) Then
                _referencedBy.GetChild(relatorRow.KeyValue)
            End If
        End Sub

        Friend ReadOnly Property HasReferencedBy(ByVal rowKeyValue As Integer) As Boolean
            Get
                If (Not _allowReferencedBy) Then
                    Return False
                End If

                Return _referencedBy.ContainsKey(rowKeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Access the collection of <see cref="Row"/>s in this table that sre referencing given <see cref="Row"/>.
        ''' </summary>
        ''' <param name="rowKeyValue">Represents the row <see cref="RowKey.Value">key value</see>.</param>
        ''' <returns>The collection of referencing <see cref="Row"/>s in this table or <c>null</c>.</returns>
        Friend ReadOnly Property ReferencedBy(ByVal rowKeyValue As Integer) As Global.ReferencedByIndexes.ReferencedByIndexBase
            Get
                Dim lookup As Global.ReferencedByIndexes.ReferencedByIndexBase = Nothing

                If (Not Me._allowReferencedBy) Then
                    Return Nothing
                End If

                ' When AllowReferencedBy is on and no entry exists, the value comes from GetChild
                ' instead of Nothing. Nothing is returned directly only when the flag is off.
                If (Not Me._referencedBy.TryGetValue(rowKeyValue, lookup)) Then
                    lookup = Me._referencedBy.GetChild(rowKeyValue)
                End If
                Return lookup
            End Get
        End Property

        ''' <summary>
        ''' Call of this method will remove the allocated memory (Used by allocated parts of RowsReferencedBy)
        ''' </summary>
        ''' <param name="rowKeyValue"></param>
        ''' <remarks></remarks>
        Friend Sub RemoveReferencedBy(ByVal rowKeyValue As Integer)
            Me._referencedBy.RemoveChild(rowKeyValue)
        End Sub

        ''' <summary>
        ''' Allocates a new collection of rows referenced by.
        ''' </summary>
        Friend Sub AllocateRowsReferencedBy()
            ' This replaces any existing collection, so all entries recorded before are dropped.
            Me._referencedBy = New ReferencedByIndexes.FragmentDictionary()
        End Sub

#End Region

#Region "CellValueTablez that reference this table"


        ''' <summary>
        ''' This variable references unique columns in other tables that can reference
        ''' ROWS from this table. This list is quequed as a part of the Serialize process
        ''' to STREAMS of other tables and assigned to the 
        ''' </summary>
        ''' <remarks>
        ''' This variable is different from the _registeredReferencedBy because it does not 
        ''' inside the structure exact rows which are referenced, only columns
        ''' in other tables that reference this table. E.g. Table 12 REFERENCES Table 1
        ''' If we only store the info that Table 12 REFERENCES Table 1 (on the level of 
        ''' ValueTables) we can after the deserialization of Table 12 specify a unique 
        ''' list of Columns that can reference ROW in Table 1. This info can be stored
        ''' elsewhere as it does not belongs to cells. 
        ''' If we also store info that cell Cell 21/C4 is referencing Column 3/C10. When
        ''' the table 12 is deserialized, this info can be only readed into the cell 21/C4
        ''' but as defined that cell cannot be connected elsewhere and need to be 
        ''' INTERNAL only. By storing the list of (unique) columns referenced by a column
        ''' we can will be able to make any changes on level of columns, e.g. A table 
        ''' full of cells referencing another table but all belongs to the same column 
        ''' we just need to delete that single column, and the update on the cells will
        ''' go automatically without any need to delete 1.000.000 of cells and generate
        ''' them again with the same data, formated equal to the referenced table.
        ''' </remarks>
        Friend ReadOnly Property CellReferentes() As Dictionary(Of Integer, HashSet(Of Integer))
            Get
                Return Me._registeredReferencedBy
            End Get
        End Property

        ''' <summary>
        ''' Adds a column key to a list of cells that can create Reference values to a 
        ''' CellReferente of target table.
        ''' </summary>
        ''' <param name="tableKey">Represents the table that Can Have Reference Values</param>
        ''' <param name="referenceColumnKey">Represents the reference value then</param>
        ''' <remarks></remarks>
        Friend Sub AddCellReferente(ByVal tableKey As Integer, _
                                    ByVal referenceColumnKey As Integer)

            Dim referentes As HashSet(Of Integer) = Nothing

            ' Column referentes can only be recorded while AllowReferencedBy is False.
            If (Me._allowReferencedBy) Then
                Throw New InvalidOperationException
            End If

            If (Not Me._registeredReferencedBy.TryGetValue(tableKey, referentes)) Then
                referentes = New HashSet(Of Integer)
                Me._registeredReferencedBy.Add(tableKey, referentes)
            End If

            ' The set ignores a column key that was already recorded for the same table.
            referentes.Add(referenceColumnKey)

        End Sub

        ''' <summary>
        ''' Extracts the unique list of cells that can have a reference value to a 
        ''' CellReference target.
        ''' </summary>
        ''' <param name="referenceValue">Represents the CellReferente that is targeted.</param>
        ''' <remarks>
        ''' The rule can be described like this: "A COLUMN IN ANOTHER TABLE CAN REFERENCE A ROW
        ''' IN THIS TABLE".
        ''' </remarks>
        Friend Function GetCellReferentes(ByVal referenceValue As CellValues.ReferenceValue) As List(Of Cell)

            Dim referentes As New List(Of Cell)

            Dim t As Table
            Dim c As ColumnBase
            Dim r As Row
            Dim refVal As CellValues.ReferenceValue

            ' Each entry maps a table key to the keys of columns in that table. A table or column
            ' that no longer resolves, or that is disposed, is skipped without an error. Every row
            ' of each listed table is scanned.
            For Each pair As KeyValuePair(Of Integer, HashSet(Of Integer)) In Me._registeredReferencedBy

                'Get the target TableBase of CellReferente
                t = Me.Model.Tables(pair.Key)

                'Just simple null and disposed check.
                If (t Is Nothing OrElse t.IsDisposed) Then
                    Continue For
                End If

                'Here we can have a list of single ROWs. The usual case is here a
                'simple list of just one item.
                For Each columnKey As Integer In pair.Value
                    'simple null and disposed check.
                    c = t.Columns.ItemByKeyValue(columnKey)
                    If (c Is Nothing OrElse c.IsDisposed) Then
                        Continue For
                    End If

                    'Find all the cells that are referencing this value.
                    If (c.ColumnType = ColumnType.Reference) Then
                        ' Only Reference columns are searched. Aggregation types other than Single
                        ' and List are ignored.
                        For Each r In t.Rows
                            Dim theCell As Cell = r.Cells(c.Key)
                            If (theCell.HasValue) Then
                                Select Case c.AggregationType
                                    Case AggregationType.Single
                                        'For the single values we have a single value stored in the cell
                                        refVal = theCell.Value
                                        If (refVal.Equals(referenceValue)) Then
                                            referentes.Add(theCell)
                                        End If

                                    Case AggregationType.List
                                        'Here we iterate the items one by one, because they can contains more items that are identical to the 
                                        'reference value used to modify this table and its cells.
                                        Dim list As CellValues.ReferenceValueList = theCell.Value
                                        For Each v As CellValues.ReferenceValue In list
                                            'If the value is identical then we have this cell on the list of cells to update.
                                            If (v.Equals(referenceValue)) Then
                                                referentes.Add(theCell)
                                                ' A cell is added once even when several items in
                                                ' its list match.
                                                Exit For
                                            End If
                                        Next 'ReferenceValueList items
                                End Select 'AggregationType
                            End If 'Cell HasValue
                        Next 'Rows
                    End If 'cell is reference column
                Next 'Column in ReferentColumns
            Next 'Table in CellReferences

            Return referentes
        End Function


#End Region

#Region "ReferenceGeometries for table rows"

#Region "ReferenceGeometries for table rows GEN2"

        Public ReadOnly Property HasReferenceGeometry() As Boolean
            Get
                Dim rg As RowReferenceGeometry

                ' Entries with no actors are ignored. ReferenceGeometryOf adds an entry on any
                ' miss, so having an entry does not mean the row has geometry.
                For Each pair As KeyValuePair(Of Integer, RowReferenceGeometry) In Me.m_RowReferenceGeometries
                    rg = pair.Value
                    If (rg.ActorCount > 0) Then
                        Return True
                    End If
                Next

                Return False
            End Get
        End Property

        Friend ReadOnly Property ContainsReferenceGeometry(ByVal keyValue As Integer) As Boolean
            Get
                Dim rg As RowReferenceGeometry = Nothing

                If (m_RowReferenceGeometries.TryGetValue(keyValue, rg) _
                    AndAlso rg.ActorCount > 0) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Friend Sub AddRowReferenceGeometry(ByVal rowKey As RowKey, ByVal rg As RowReferenceGeometry)
            ' This replaces any entry for the row. The replaced instance does not get the
            ' Dispose call that RemoveRowReferenceGeometry makes.
            m_RowReferenceGeometries(rowKey.Value) = rg
        End Sub

        Friend ReadOnly Property ReferenceGeometryOf(ByVal rowKeyValue As Integer) As RowReferenceGeometry
            Get
                Dim rg As RowReferenceGeometry = Nothing

                ' Reading this for an unknown row adds a new entry for it, keyed by this table's
                ' key and the row key value.
                If (Not Me.m_RowReferenceGeometries.TryGetValue(rowKeyValue, rg)) Then
                    rg = New RowReferenceGeometry(New CellValues.ReferenceValue(Me.TableKey, rowKeyValue), Me.Model)
                    Me.m_RowReferenceGeometries.Add(rowKeyValue, rg)
                End If

                Return rg
            End Get
        End Property

        Friend Sub RemoveRowReferenceGeometry(ByVal rowKey As RowKey)
            Dim rg As RowReferenceGeometry = Nothing

            If (Me.m_RowReferenceGeometries.TryGetValue(rowKey.Value, rg)) Then
                ' Dispose runs before the entry is removed. A row with no entry is a no-op.
                rg.Dispose()

                Me.m_RowReferenceGeometries.Remove(rowKey.Value)
            End If
        End Sub
#End Region

#Region "RAGTIME"

        Friend Sub AddRowAppearance3DOverride(ByVal rowKey As RowKey, ByVal appearance3D As Appearance3D)
            ' This replaces any earlier override for the row. The getter below returns Nothing
            ' when the row has none, and Remove on a missing row does nothing.
            Me._appearance3Ds(rowKey.Value) = appearance3D
        End Sub

        Friend ReadOnly Property ContainsRowAppearance3DOverride(ByVal rowKey As RowKey) As Boolean
            Get
                Return Me._appearance3Ds.ContainsKey(rowKey.Value)
            End Get
        End Property

        Friend ReadOnly Property RowAppearance3DOverride(ByVal rowKey As RowKey) As Appearance3D
            Get
                Dim app As Appearance3D = Nothing

                If (Not Me._appearance3Ds.TryGetValue(rowKey.Value, app)) Then
                    Return Nothing
                End If
                Return app
            End Get
        End Property

        Friend Sub RemoveRowAppearance3DOverride(ByVal rowKey As RowKey)
            Me._appearance3Ds.Remove(rowKey.Value)
        End Sub

#End Region

#End Region

#Region "Model item overrides"






#End Region

#Region "Identity registration"

        Friend Function CheckAddIdentity(ByVal item As IdentityBase) As Boolean Implements IIdentityRegistry.CheckAddIdentity
            ' Both checks use the identity's KeyValue. An identity already known to this
            ' table or to the model is refused.
            If (m_RegisteredIdentityKeys.ContainsKey(item.KeyValue)) Then
                Return False
            End If

            If (Me.Model.Identities.GetUsedInTableByKeyValue(item.KeyValue) IsNot Nothing) Then
                Return False
            End If

            Return True
        End Function

        Friend Sub RegisterIdentity(ByVal item As IdentityBase) Implements IIdentityRegistry.RegisterIdentity
            Me.Model.Identities.AddUsedInTable(item, Me)

            ' Model-level registration always happens. _OnTableIdentityAdded is called only once the table has
            ' more than one identity.
            If (Me.Identities.Count > 1) Then
                Me.Model.RaiseTableIdentityAdded(Me, item)
            End If
        End Sub


#End Region

#Region "Equality"

        Public Shared Operator =(ByVal left As Table, ByVal right As Table) As Boolean
            ' Nothing equals only Nothing. With a non-null left side this calls Equals, which
            ' throws if left is disposed.
            If (left Is Nothing) Then
                Return right Is Nothing
            End If

            Return left.Equals(right)
        End Operator





#End Region

#Region "Appearance 3D"

        Public ReadOnly Property HasAppearance3DParent() As Boolean Implements IWithAppearance3D.HasAppearance3DParent
            Get
                ' A table always has the Model as its appearance parent.
                Return True
            End Get
        End Property




        Public Sub SetAppearance3DOverride(ByVal key As String) Implements IWithAppearance3D.SetAppearance3DOverride
            If (String.IsNullOrEmpty(key)) Then
                Throw New ArgumentException("The appearance key is empty.", "key")
            End If

            ' Both checks run before the current override is removed, so an empty or unknown key
            ' throws and leaves the existing override in place.
            If (Not Me.Model.Cube.Appearances3D.ContainsKey(key)) Then
                Throw New ArgumentException("The appearance '" & key & "' is not defined.", "key")
            End If

            Me.RemoveAppearance3DOverride()

            _appearance3DOverride = Me.Model.Cube.Appearances3D(key)
        End Sub




#End Region

#Region "Serialization methods - identities, classifications, cells"

        Friend Sub SerializeIdentities(ByVal writer As StreamSectionWriter)
            ' The order is: table key, source identity, AllowReferencedBy flag, the other
            ' identities, classifications, then an appearance flag followed by a key only when an
            ' override exists.
            writer.WriteInt32(Me.TableKey)

            'Write the source identity of the table.
            writer.WriteInt32(Me.SourceIdentity.KeyValue)
            writer.WriteBoolean(Me.AllowReferencedBy)

            ' The source identity is written on its own above, so the count excludes it and the
            ' loop skips it by key. This holds only while the source identity is in Identities
            ' exactly once. Example: with 3 identities, it writes 2 followed by the two non-source
            ' identity values.
            writer.WriteInt32(Me.Identities.Count - 1)
            For Each item As IdentityBase In Me.Identities
                If (Not (item.Key = Me.SourceIdentity.Key)) Then
                    writer.WriteInt32(item.KeyValue)
                End If
            Next

            writer.WriteInt32(Me.Classifications.Count)
            For Each classification As ClassificationBase In Me.Classifications
                writer.WriteInt32(classification.GetKey)
            Next

            If (Me.HasAppearance3DOverride) Then
                writer.WriteBoolean(True)
                writer.WriteString(Me.Appearance3DOverride.Key)
            Else
                writer.WriteBoolean(False)
            End If
        End Sub

        Friend Sub SerializeColumns(ByVal writer As StreamSectionWriter)
            writer.WriteInt32(Me.TableKey)
            writer.WriteInt32(Me.Columns.Count)
            For Each column As ColumnBase In Me.Columns
                writer.WriteInt32(column.KeyValue)
                'Write the source identity of the column.
                writer.WriteInt32(column.SourceIdentity.KeyValue)

                ' Each column writes a nested section with its own tag byte: 22 for measure
                ' columns, 23 for ReferencedBy columns and 21 for all others. The payload inside
                ' each section differs by kind.
                If (column.ColumnType = ColumnType.MeasureValue) Then
                    Dim measureColumn As MeasureValueColumnBase = CType(column, MeasureValueColumnBase)

                    With New StreamSectionWriter(CByte(22), writer)
                        .WriteInt32(column.AggregationType)
                        .WriteInt32(measureColumn.UnitType)
                        ' An empty string is written when there is no unit override, so the unit
                        ' field is present in every measure section.
                        If (measureColumn.HasUnitOverride) Then
                            .WriteString(measureColumn.Unit.UnitSymbol)
                        Else
                            .WriteString(String.Empty)
                        End If

                        .Dispose()
                    End With

                ElseIf (column.ColumnType = ColumnType.ReferencedBy) Then

                    Dim referencedByColumn As ReferencedByColumn = CType(column, ReferencedByColumn)

                    With New StreamSectionWriter(CByte(23), writer)
                        .WriteInt32(referencedByColumn.ReferencedByType)
                        ' How much follows the type depends on ReferencedByType. AnyTableAnyColumn
                        ' writes the type only, and the other cases write one or two identity or
                        ' classification values.
                        Select Case referencedByColumn.ReferencedByType

                            Case ReferencedByColumnType.AnyTableAnyColumn
                                'Do not write anything in this case.

                            Case ReferencedByColumnType.TableIdentityAnyColumn
                                'write just right side
                                .WriteInt32(referencedByColumn.ReferencedByTableIdentity.KeyValue)

                            Case ReferencedByColumnType.TableIdentityColumnIdentity
                                'write both side
                                .WriteInt32(referencedByColumn.ReferencedByTableIdentity.KeyValue)
                                .WriteInt32(referencedByColumn.ReferencedByColumnIdentity.KeyValue)

                            Case ReferencedByColumnType.TableClassificationColumnIdentity
                                'write left and right side
                                .WriteInt32(referencedByColumn.ReferencedByTableClassification.GetKey)
                                .WriteInt32(referencedByColumn.ReferencedByColumnIdentity.KeyValue)

                        End Select

                        .Dispose()
                    End With

                Else

                    With New StreamSectionWriter(CByte(21), writer)
                        .WriteInt32(column.ColumnType)
                        .WriteInt32(column.AggregationType)
                        .Dispose()
                    End With

                End If

                'Serialize the identities
                writer.WriteInt32(column.Identities.Count - 1)
                ' As for the table, the count excludes the source identity that was already
                ' written for this column.
                For Each item As IdentityBase In column.Identities
                    If (Not (item.Key = column.SourceIdentity.Key)) Then
                        writer.WriteInt32(item.KeyValue)
                    End If
                Next

                'Serialize the classifications
                writer.WriteInt32(column.Classifications.Count)
                For Each item As ClassificationBase In column.Classifications
                    writer.WriteInt32(item.GetKey)
                Next
            Next
        End Sub

        Friend Sub SerializeRows(ByVal writer As StreamSectionWriter)

            Dim currentRowKey As ActorKey
            writer.WriteInt32(Me.TableKey)
            Dim counter As Integer = -1
            writer.WriteInt32(Me.Rows.Count)

            For Each item As Row In Me.Rows
                'Row key must be an increasing value.
                Dim cmp As Integer = item.KeyValue
                ' Row keys must strictly increase, and the first key must be 0 or more because the
                ' counter starts at -1. Example: keys 0, 3, 7 pass, while 0, 3, 3 throws at the
                ' second 3. The throw happens after the row count and the earlier rows are already
                ' in the stream.
                If (cmp <= counter) Then
                    Throw New ArgumentException(String.Format("The {0} has invalid increasing row key sequence. {1} found after {2}", Me.Name, cmp, counter))
                Else
                    counter = cmp
                End If

                writer.WriteInt32(cmp)

                ' A presence flag comes first, and the key or actor list follows only when the
                ' flag is True.
                If (item.HasAppearance3DOverride) Then
                    writer.WriteBoolean(True)
                    writer.WriteString(item.Appearance3DOverride.Key)
                Else
                    writer.WriteBoolean(False)
                End If

                If (item.HasReferenceGeometry) Then
                    writer.WriteBoolean(True)
                    ' ActorCount is written before the ActorKeys are enumerated, so the number of
                    ' keys written must equal that count.
                    writer.WriteInt32(item.ReferenceGeometry.ActorCount)
                    For Each currentRowKey In item.ReferenceGeometry.ActorKeys
                        writer.WriteInt32(currentRowKey.Value)
                    Next
                Else
                    writer.WriteBoolean(False)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Serializes the cells of all rows of this table.
        ''' </summary>
        ''' <param name="writer">Represents the target <see cref="StreamSectionWriter"/> for the serialization process of <see cref="Cell"/>s.</param>
        ''' <remarks></remarks>
        Friend Sub SerializeCells(ByVal writer As StreamSectionWriter)

            writer.WriteInt32(Me.TableKey)
            writer.WriteInt32(Me.Rows.Count)

            Dim theCell As Cell
            Dim columnCellsMarked As List(Of Cell)

            For Each theRow As Row In Me.Rows

                ' The list is sized to the row's cell count, which is an upper bound on how many
                ' cells get marked.
                writer.WriteInt32(theRow.KeyValue)
                'Me should not do, but it is easier to store superset than go through all rows and find number.
                columnCellsMarked = New List(Of Cell)(theRow.Cells.Count)

                'Go through the list of cells. It is vital to understand that structure.
                For Each theCell In theRow.Cells
                    'Cells of ReferencedBy columns are not serialized.
                    If (theCell.Column.ColumnType = ColumnType.ReferencedBy) Then
                        ' Cells of ReferencedBy columns are left out, as are Unavailable cells and
                        ' Available cells whose value has no items. A cell with any other status
                        ' is written without a value, because only Available cells append their
                        ' value below.
                        Continue For
                    End If

                    'Check if a column is available but the cell is not for it the this cell is not serialized.
                    If (theCell.Status = CellStatus.Unavailable) Then
                        Continue For
                    End If

                    'Available cells are serialized only when they contain any value.
                    If (theCell.Status = CellStatus.Available) Then
                        If (theCell.Value.Count > 0) Then
                            columnCellsMarked.Add(theCell)
                        End If
                    Else
                        columnCellsMarked.Add(theCell)
                    End If
                Next
                'Column and the number of cells.
                writer.WriteInt32(columnCellsMarked.Count)
                ' For each marked cell the order is: column value, type name, status, then the
                ' value only when the status is Available. This order must match the order the
                ' cells are read back.
                For Each markedCell As Cell In columnCellsMarked
                    With writer
                        .WriteInt32(markedCell.Column.KeyValue)
                        .WriteString(markedCell.TypeName)
                        .WriteInt32(markedCell.Status)
                        If (markedCell.Status = CellStatus.Available) Then
                            markedCell.Value.AppendToStreamSection(writer, True)
                        End If
                    End With
                Next
            Next
        End Sub

#End Region

#Region "Optimization"


#End Region

#Region " IDisposable Support "


        ''' <summary>
        ''' Releases all resources referenced by this object.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            ' A second call returns at once.
            If (Me.IsDisposed) Then
                Return
            End If

            'Free up all columns.
            Me._columns.Dispose()
            Me._columns = Nothing

            Me._identities.DisposeManaged()
            Me._identities = Nothing

            Me._classifications.Dispose()
            Me._classifications = Nothing

            Me._appearance3DOverride = Nothing

            ' Unlike DisposeAll and DisposeCopy, only this path removes the table from
            ' Model.Tables and calls _OnTableRemoved with its key.
            Me.Model.Tables.Remove(Me)
            Me.Model.RaiseTableRemoved(Me.Key)

            'Call the base dispose to release memory consumption of module predecesor.
            'Set the object as disposed object. Next dispose calls are now useless and
            'simply stops without notice.
            Me.DisposeBase()

            ' The flag is set last, so everything above, including removal from the model's table
            ' collection, still runs while members that call CheckDisposed work.
            Me._isDisposed = True
        End Sub

        ''' <summary>
        ''' There is no disposed guard here. A second call reaches Me.Columns, which throws
        ''' ObjectDisposedException.
        ''' </summary>
        Friend Overridable Sub DisposeAll()
            Me.Columns.Release()
            Me._columns = Nothing

            Me._identities.DisposeManaged()
            Me._identities = Nothing

            Me._classifications.TheDispose()
            Me._classifications = Nothing

            Me._appearance3DOverride = Nothing

            Me.DisposeBase()

            Me._isDisposed = True
        End Sub

        Friend Overridable Sub DisposeCopy()
            ' This only drops references. The collections themselves get no clearing call, so any
            ' other holder of them keeps their content.
            Me._columns = Nothing

            Me._identities = Nothing

            Me._classifications = Nothing

            Me._appearance3DOverride = Nothing

            Me.DisposeBase()

            Me._isDisposed = True
        End Sub

        Protected Sub CheckDisposed()
            If (Me.IsDisposed) Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

#End Region

    End Class

End Namespace
