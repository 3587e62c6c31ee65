Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4

Namespace simplebim.Developer.Core.Modules.IFC4Layers


    Partial Public NotInheritable Class IFCFlatLayer

#Region "Private Methods"

        'This method appends the address and all its parts
        Private Sub AppendAddresPart(Target_Table As Table, target_row As Row, source_table As Table, source_row As Row,
                                     NoPropertySet As Boolean, Model As Model)

            'Address columns
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_AddressType, NoPropertySet, Model)
            ' The calls are independent of each other, and each one creates its column only the
            ' first time its key appears in the target table.
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_Purpose, NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_AddressLines, NoPropertySet, Model)

            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_Town, NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_Region, NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_PostalCode, NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_Country, NoPropertySet, Model)

            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_FloorName, NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_BuildingName, NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", Identities.AttributeName.Address_SiteName, NoPropertySet, Model)

        End Sub

        Private Sub AppendSecondAddressPart(Target_Table As Table, target_row As Row, source_table As Table, source_row As Row,
                                            NoPropertySet As Boolean, Model As Model)

            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)

        End Sub

        Private Sub AppendThirdAddressPart(Target_Table As Table, target_row As Row, source_table As Table, source_row As Row,
                                           NoPropertySet As Boolean, Model As Model)

            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)
            AppendAttribute(Target_Table, target_row, source_table, source_row,
                                 "", "", NoPropertySet, Model)

        End Sub

        'Append attribute appends an attribute value to a target table.
        'If the column does not exist yet it is created with the data type of the value,
        'therefore if the value has no supported type there is no column.

        Private Sub AppendAttribute(Target_Table As Table, target_row As Row, source_table As Table, source_row As Row,
                                    specialproperty_Name As String, Source_Columnname As String,
                                    NoPropertySet As Boolean, Model As Model)

            Dim new_AggregationType_Int As AggregationType
            Dim New_DataType_String As String
            Dim TargetIdentity As SemanticIdentity = Nothing
            Dim SpecialPropertySetIdentityKey As String
            Dim Source_TypeName As String
            Dim SourceCell As CellValueBase
            Dim target_value_type As ColumnType
            Dim Source_Cell As Cell

            ' The key is built from the target table name, the special property name and the
            ' source column name. The same triple always maps to the same column, so all rows
            ' share it.
            SpecialPropertySetIdentityKey = Identities.GetFlatSpecialPropertySetIdentityKey(Target_Table.Name, specialproperty_Name, Source_Columnname)

            'Get some properties
            With source_table.Columns(Identities.GetAttributeIdentityKey(specialproperty_Name, Source_Columnname))

                Source_Cell = source_row.Cells.Item(.Key)
                Source_TypeName = Source_Cell.TypeName
                New_DataType_String = .ColumnType.ToString
                SourceCell = Source_Cell.Value
            End With

            ' When the target column already exists, identity lookup and type detection are
            ' skipped, so the column keeps the type it was given for the first value that created
            ' it.
            If Target_Table.Columns.Contains(SpecialPropertySetIdentityKey) Then GoTo ColExists

            If NoPropertySet Then
                TargetIdentity = Identities.GetFlatSpecialPropertySetIdentity(Target_Table.Name, specialproperty_Name, Source_Columnname, Source_TypeName, New_DataType_String, Model.Cube)

            Else
                TargetIdentity = Identities.GetFlatSpecialPropertySetIdentity(Target_Table.Name, specialproperty_Name, Source_Columnname, Source_TypeName, New_DataType_String, Model.Cube)

            End If

            'ColumnType,AggreationType
            target_value_type = ColumnType.Undefined
            ' Undefined and None together mean that no supported type has been found yet.
            new_AggregationType_Int = AggregationType.None

FindDataType:
            If TypeOf SourceCell Is StringValue Then
                target_value_type = ColumnType.String
                new_AggregationType_Int = AggregationType.List

            ElseIf TypeOf SourceCell Is DoubleValue Then
                target_value_type = ColumnType.Double
                new_AggregationType_Int = AggregationType.List

            ElseIf TypeOf SourceCell Is IntegerValue Then
                target_value_type = ColumnType.Integer
                new_AggregationType_Int = AggregationType.List

            End If

CreateColIfNotExists:
            ' Only String, Double and Integer values create a column. Any other value type, or a
            ' cell value of Nothing, leaves the type Undefined, so no column is made and nothing
            ' is written.
            If Not (target_value_type = ColumnType.Undefined) And
               Not (new_AggregationType_Int = AggregationType.None) Then

                ' The column is created once per key. On every later row, the Contains check above
                ' jumps straight to ColExists.
                Dim new_column As ColumnBase = Target_Table.Columns.Add(TargetIdentity, target_value_type, new_AggregationType_Int)
                FlatAspect(new_column)
            End If

ColExists:
            ' This may find no column when the value type was unsupported, and the check below
            ' covers that case.
            Dim NewAttributeColumn As ColumnBase = Target_Table.Columns(SpecialPropertySetIdentityKey)

            'Ready to append the row with parameters
            If Not NewAttributeColumn Is Nothing Then
                ' A target cell that is already Ok is never overwritten, so the first source that
                ' supplies a value for this column wins and later appends for the same row are
                ' ignored.
                If Not (target_row.Cells.Item(NewAttributeColumn.Key).Status = CellStatus.Ok) Then

                    target_row.Cells.Add(NewAttributeColumn.Key, SourceCell)
                End If
            End If

        End Sub

        ' This method forms the fix columns of ADDRESS
        Private Sub BuildAddressPart(target_table As Table, target_row As Row, source_table As Table, source_row As Row, addressKey As String,
                                   Not_Propertyset As Boolean, cube As Model)

            Dim row_reference_column As ColumnBase = Nothing
            Dim new_reference_column As ColumnBase = Nothing

            ' A source table without an ADDRESS column has nothing to follow.
            If Not source_table.TryGetColumn(Identities.Property.ADDRESS, row_reference_column) Then Return

            Dim reference_cell As Cell = source_row.Cells.Item(row_reference_column.Key)
            If reference_cell.Status <> CellStatus.Ok Then Return
            ' This cast assumes that an Ok ADDRESS cell always holds a ReferenceValueList.
            Dim pointer As ReferenceValueList = CType(reference_cell.Value, ReferenceValueList)

            Dim pointer_to_row As Row = Nothing
            Dim value_enum As IEnumerator(Of Row) = Nothing
            Dim AddressCell As Cell
            Dim relatedAddressVal As String
            Dim relatedAddressType As String
            'Iterate trough all referenced rows.
            Try
                ' The enumerator is disposed in the Finally block even if an append throws part
                ' way through.
                value_enum = pointer.Rows(cube).GetEnumerator
                While value_enum.MoveNext

                    'The pointer to the row
                    pointer_to_row = value_enum.Current

                    If Not pointer_to_row.Table.TryGetColumn(Identities.Property.ADDRESS, new_reference_column) Then Continue While

                    AddressCell = pointer_to_row.Cells.Item(new_reference_column.Key)
                    If AddressCell.Status <> CellStatus.Ok Then Continue While

                    ' This cast assumes that the referenced row's ADDRESS cell holds a
                    ' StringValue.
                    relatedAddressVal = CType(AddressCell.Value, StringValue).Value
                    relatedAddressType = AddressCell.TypeName

                    ' IfcAddress rows are appended directly. IfcBuildingAddress rows are followed
                    ' through AppendSpecialProperty only when ShareIn returns False. Rows of any
                    ' other entity are skipped.
                    If pointer_to_row.Table.Identities.Contains(Identities.Entities.IfcAddress) Then
                        AppendAddressRow(target_table, target_row, pointer_to_row,
                                         addressKey, relatedAddressVal,
                                         Not_Propertyset, cube)
                    Else
                        If Not pointer_to_row.Table.Identities.Contains(Identities.Entities.IfcBuildingAddress) Then Continue While

                        If Not ShareIn(pointer_to_row) Then
                            AppendSpecialProperty(target_table, target_row, pointer_to_row.Table, pointer_to_row,
                                                  addressKey, Not_Propertyset, cube)
                        End If
                    End If

                End While
            Finally
                If Not value_enum Is Nothing Then value_enum.Dispose()
            End Try

        End Sub

        'AppendSpecialProperty follows the references of the source row and appends the referenced rows to the target row.
        'The function is called recursively, following the references down to the bottom.
        Private Sub AppendSpecialProperty(Target_Table As Table, target_row As Row, source_table As Table, source_row As Row,
                                        specialproperty_Name As String, NoPropertySet As Boolean, Model As Model)

            Dim AttributeValue As String = Nothing
            Dim ReferencedRow As Row
            Dim Reference_List As ReferenceValueList

            ReferencedRow = Nothing
            Dim row_reference_column As ColumnBase = source_table.Columns(Identities.Property.PROCESS)

            ' Get the ReferenceValueList of References.
            Reference_List = CType(source_row.Cells.Item(row_reference_column.Key).Value, ReferenceValueList)
            ' A reference cell without a list ends this branch of the recursion.
            If Reference_List Is Nothing Then Return

            ' Follow all leads
            Dim row_identity_column As ColumnBase

            For Each Reference As ReferenceValue In Reference_List

                ' References that cannot be resolved to a row in the model are skipped.
                If Not Reference.TryGetRow(Model, ReferencedRow) Then Continue For

                row_identity_column = ReferencedRow.Table.Columns(Identities.Property.PROCESS_UNNAMED)
                ' This assumes that every referenced row has a PROCESS_UNNAMED column holding a
                ' StringValue.
                AttributeValue = CType(ReferencedRow.Cells.Item(row_identity_column.Key).Value, StringValue).Value

                If ReferencedRow.Table.Identities.Contains("") Then
                    AppendAddressRow(Target_Table, target_row, ReferencedRow,
                                     specialproperty_Name, AttributeValue,
                                     NoPropertySet, Model)

                ElseIf ReferencedRow.Table.Identities.Contains(Identities.Entities.IfcProcess) AndAlso Not ShareIn(ReferencedRow) Then
                    ' Each call descends one level for every referenced IfcProcess row that
                    ' ShareIn does not reject. The depth therefore equals the length of the
                    ' reference chain, for example three nested process rows give three nested
                    ' calls.
                    Call AppendSpecialProperty(Target_Table, target_row, ReferencedRow.Table, ReferencedRow,
                                               specialproperty_Name, NoPropertySet, Model)

                End If

            Next

        End Sub

#End Region

    End Class

End Namespace
