' Follows the address references of a source row and writes what they lead to onto a flat target
' row. BuildAddressPart reads the ADDRESS reference list of the source row and walks each
' referenced row. Rows whose table carries the IfcAddress identity have their address text handed
' to AppendAddressRow. IfcBuildingAddress rows go on to AppendSpecialProperty when ShareIn is
' false. AppendSpecialProperty walks the PROCESS references of a row the same way and calls itself
' for IfcProcess rows, so reference chains are followed depth-first. The target table, target row,
' key, flag and model pass through every call unchanged.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4

' Members of IFCFlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Namespace simplebim.Developer.Core.Modules.IFC4Layers
    Partial Public NotInheritable Class IFCFlatLayer

        Private Sub BuildAddressPart(target_table As Table, target_row As Row, source_table As Table, source_row As Row, addressKey As String,
                                   Not_Propertyset As Boolean, cube As Model)

            Dim row_reference_column As ColumnBase = Nothing
            Dim new_reference_column As ColumnBase = Nothing

            ' The method returns without touching the target when the source table has no ADDRESS
            ' column or when its cell status is not Ok; only after both checks is the value cast
            ' to a ReferenceValueList.
            If Not source_table.TryGetColumn(Identities.Property.ADDRESS, row_reference_column) Then Return

            Dim reference_cell As Cell = source_row.Cells.Item(row_reference_column.Key)
            If reference_cell.Status <> CellStatus.Ok Then Return
            Dim pointer As ReferenceValueList = CType(reference_cell.Value, ReferenceValueList)

            Dim pointer_to_row As Row = Nothing
            Dim value_enum As IEnumerator(Of Row) = Nothing
            Dim AddressCell As Cell
            Dim relatedAddressVal As String
            Dim relatedAddressType As String
            'Iterate trough all referenced rows.
            Try
                ' The enumerator is declared outside the Try so that the Finally block can dispose
                ' it even when a referenced row throws mid-loop.
                value_enum = pointer.Rows(cube).GetEnumerator
                While value_enum.MoveNext

                    'The pointer to the row
                    pointer_to_row = value_enum.Current

                    ' A referenced row whose table lacks an ADDRESS column, or whose address cell
                    ' is not Ok, is skipped, and the remaining references are still processed.
                    If Not pointer_to_row.Table.TryGetColumn(Identities.Property.ADDRESS, new_reference_column) Then Continue While

                    AddressCell = pointer_to_row.Cells.Item(new_reference_column.Key)
                    If AddressCell.Status <> CellStatus.Ok Then Continue While

                    relatedAddressVal = CType(AddressCell.Value, StringValue).Value
                    relatedAddressType = AddressCell.TypeName

                    ' The IfcAddress test comes first, so a table carrying both identities goes to
                    ' AppendAddressRow and never reaches the building address branch.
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
                ' value_enum is still Nothing if pointer.Rows or GetEnumerator throws, which is
                ' why it is checked before Dispose.
                If Not value_enum Is Nothing Then value_enum.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' Each IfcProcess row reached through PROCESS is handled by a recursive call with that row
        ''' as the new source, so the call depth grows with the length of the reference chain.
        ''' </summary>
        Private Sub AppendSpecialProperty(Target_Table As Table, target_row As Row, source_table As Table, source_row As Row,
                                        specialproperty_Name As String, NoPropertySet As Boolean, Model As Model)

            Dim AttributeValue As String = Nothing
            Dim ReferencedRow As Row
            Dim Reference_List As ReferenceValueList

            ReferencedRow = Nothing
            Dim row_reference_column As ColumnBase = source_table.Columns(Identities.Property.PROCESS)

            ' Get the ReferenceValueList of References.
            Reference_List = CType(source_row.Cells.Item(row_reference_column.Key).Value, ReferenceValueList)
            ' An empty reference value ends the walk for this row without writing anything.
            If Reference_List Is Nothing Then Return

            ' Follow all leads
            Dim row_identity_column As ColumnBase

            For Each Reference As ReferenceValue In Reference_List

                ' A reference that does not resolve to a row in Model is skipped, and the loop
                ' moves on to the next one.
                If Not Reference.TryGetRow(Model, ReferencedRow) Then Continue For

                row_identity_column = ReferencedRow.Table.Columns(Identities.Property.PROCESS_UNNAMED)
                ' The referenced row's PROCESS_UNNAMED text becomes the value passed on as the
                ' address value.
                AttributeValue = CType(ReferencedRow.Cells.Item(row_identity_column.Key).Value, StringValue).Value

                If ReferencedRow.Table.Identities.Contains("") Then
                    AppendAddressRow(Target_Table, target_row, ReferencedRow,
                                     specialproperty_Name, AttributeValue,
                                     NoPropertySet, Model)

                ElseIf ReferencedRow.Table.Identities.Contains(Identities.Entities.IfcProcess) AndAlso Not ShareIn(ReferencedRow) Then
                    Call AppendSpecialProperty(Target_Table, target_row, ReferencedRow.Table, ReferencedRow,
                                               specialproperty_Name, NoPropertySet, Model)

                End If

            Next

        End Sub

End Class
End Namespace
