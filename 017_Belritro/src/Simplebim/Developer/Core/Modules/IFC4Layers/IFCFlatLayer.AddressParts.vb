' Copies address data from a source row into a flat target table, one source attribute per target
' column. AppendAddresPart passes the address attributes one by one to AppendAttribute.
' AppendAttribute derives a target column key from the target table name and the attribute names,
' and creates that column the first time the key is seen. The new column's type comes from the
' runtime type of the source value. It then copies the source cell into the target row. The first
' value that reaches a key fixes the column type, and later rows reuse that column whatever their
' own value type.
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

        ''' <summary>
        ''' Each of these calls gets the same arguments, so all of them resolve to the same target
        ''' key. Only the first call can create the column; the later ones find it already present
        ''' and go straight to the append step.
        ''' </summary>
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

        ''' <summary>
        ''' Works like AppendSecondAddressPart, with eight identical calls. Only the first can
        ''' create the target column, and the rest reach the existing-column path.
        ''' </summary>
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

            ' The working variables are filled in two phases: first from the source column and
            ' cell, then by the type detection that decides whether a target column can be
            ' created.
            Dim new_AggregationType_Int As AggregationType
            Dim New_DataType_String As String
            Dim TargetIdentity As SemanticIdentity = Nothing
            Dim SpecialPropertySetIdentityKey As String
            Dim Source_TypeName As String
            Dim SourceCell As CellValueBase
            Dim target_value_type As ColumnType
            Dim Source_Cell As Cell

            ' The key is computed once and used twice: to test whether the column already exists
            ' and to fetch the column before appending. The identity built below must produce this
            ' same key for the final lookup to find a freshly added column.
            SpecialPropertySetIdentityKey = Identities.GetFlatSpecialPropertySetIdentityKey(Target_Table.Name, specialproperty_Name, Source_Columnname)

            'Get some properties
            With source_table.Columns(Identities.GetAttributeIdentityKey(specialproperty_Name, Source_Columnname))

                ' The source column is looked up by a different key function than the target and
                ' is used without a check, so the caller must pass names that exist in the source
                ' table.
                Source_Cell = source_row.Cells.Item(.Key)
                Source_TypeName = Source_Cell.TypeName
                ' The declared type of the source column and the type name of the source cell only
                ' feed the target identity. The target column's storage type is decided later from
                ' the value itself.
                New_DataType_String = .ColumnType.ToString
                SourceCell = Source_Cell.Value
            End With

            ' Once a column exists under the key, identity building and type detection are
            ' skipped. A later row whose value is, for example, a DoubleValue is still appended
            ' into a column created as String by an earlier row.
            If Target_Table.Columns.Contains(SpecialPropertySetIdentityKey) Then GoTo ColExists

            If NoPropertySet Then
                ' The identity is built from the target table name, both attribute names, the
                ' source cell's type name, the source column's type string and the model's cube.
                TargetIdentity = Identities.GetFlatSpecialPropertySetIdentity(Target_Table.Name, specialproperty_Name, Source_Columnname, Source_TypeName, New_DataType_String, Model.Cube)

            Else
                TargetIdentity = Identities.GetFlatSpecialPropertySetIdentity(Target_Table.Name, specialproperty_Name, Source_Columnname, Source_TypeName, New_DataType_String, Model.Cube)

            End If

            'ColumnType,AggreationType
            target_value_type = ColumnType.Unknown
            ' These defaults mark "no supported type". If they survive detection, no column is
            ' created.
            new_AggregationType_Int = AggregationType.None

FindDataType:
            ' The value's runtime type chooses the column type. A StringValue holding a town name
            ' gives a String column, an IntegerValue gives an Integer column, and each gets List
            ' aggregation.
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
            ' Every matched branch sets both the type and the aggregation, so a column is created
            ' exactly when the value is a string, double or integer value.
            If Not (target_value_type = ColumnType.Unknown) And
               Not (new_AggregationType_Int = AggregationType.None) Then

                Dim new_column As ColumnBase = Target_Table.Columns.Add(TargetIdentity, target_value_type, new_AggregationType_Int)
                ' FlatAspect runs only on columns created here, never on columns found already
                ' existing.
                FlatAspect(new_column)
            End If

ColExists:
            ' When the value type was unsupported and no earlier call created the column, there is
            ' no column under this key. The check below guards that case, and nothing is appended.
            Dim NewAttributeColumn As ColumnBase = Target_Table.Columns(SpecialPropertySetIdentityKey)

            'Ready to append the row with parameters
            If Not NewAttributeColumn Is Nothing Then
                ' A cell that already has Ok status is left alone, so the first value written for
                ' a row and column wins over later calls with the same key.
                If Not (target_row.Cells.Item(NewAttributeColumn.Key).Status = CellStatus.Ok) Then

                    ' The source value object is added under the target column's key. Its type
                    ' matches the column only when this call or an earlier one with the same value
                    ' type created the column.
                    target_row.Cells.Add(NewAttributeColumn.Key, SourceCell)
                End If
            End If

        End Sub

        ' This method forms the fix columns of ADDRESS

        'AppendSpecialProperty follows the references of the source row and appends the referenced rows to the target row.
        'The function is called recursively, following the references down to the bottom.

#End Region

    End Class

End Namespace
