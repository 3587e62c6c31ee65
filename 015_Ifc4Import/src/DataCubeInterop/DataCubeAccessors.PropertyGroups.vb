' Reads named attributes of one engine instance and writes them into a row of a data cube table,
' creating single-value property columns when they are first needed. The four property-group
' routines each check a lookup flag and then call AddPropertyColumn once per fixed pair of lookup
' strings, passing the same table, row, parent instance number, model and record list along.
' AddPropertyColumn reads the attribute in the form its column type requires, creates and
' classifies the column if the table lacks it, and fills the cell only if the row's cell is not
' already valid. For a column that this call creates, it also appends a text record to the shared
' list that the callers pass in. HasInheritedClassification is a separate table-level check
' against the model's inheritance hierarchy classification.
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine

Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4.Identities

Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Imports Belritro.simplebim.Developer.Core.Units

Imports IfcInterop

Namespace DataCubeInterop
	Partial Friend Class DataCubeAccessors

#Region "Document Infrastructure"


#End Region

#Region "Tables"

		''' <summary>
		''' Derives a table identity key from the classification key, then returns True only when a
		''' table with that key exists in the model and carries the cube's inheritance hierarchy
		''' classification; an empty derived key or a missing table gives False.
		''' </summary>
		Private Shared Function HasInheritedClassification(ByVal ClassificationKey As String, ByVal model As Model) As Boolean

			Dim PropertyClassficationIdentity As ClassificationBase = Nothing
			Dim TableEntity As Table = Nothing

			Dim TableIdentityKey As String = String.Empty

			PropertyClassficationIdentity = Nothing
			TableIdentityKey = GetEntityIdentityKey(ClassificationKey)

			' The hierarchy classification is looked up on every call, before the key is checked,
			' so it is fetched even when the result turns out to be False.
			PropertyClassficationIdentity = model.Cube.Classifications(Classifications.GetInheritanceHierarchyKey(FeatureFlags.StringLookup.GetString(10392)))

			If String.IsNullOrEmpty(TableIdentityKey) = False Then

				TableEntity = Nothing
				TableEntity = model.Tables(TableIdentityKey)

				If TableEntity IsNot Nothing Then

					' Membership is tested by the classification's key string, not by the
					' classification object.
					If TableEntity.Classifications.Contains(PropertyClassficationIdentity.Key) Then

						Return True

					End If

				End If

			End If

			Return False

		End Function

#End Region

		''' <summary>
		''' Adds four fixed property columns in call order: one mass measure, one wide-text string,
		''' one plain double and a second wide-text string. A set flag 120 skips the whole group,
		''' which is the opposite sense from the optional and extra groups.
		''' </summary>
		Private Shared Sub AddCoreProperties(ByVal table As Table, ByVal row As Row, ByVal ParentTableKey As String, ByVal ParentRelationElementNumber As Int64, ByVal isModelCube As Boolean, ByVal decodeText As Boolean, ByVal model As Model, ByVal identityAndValueList As List(Of StringRecords.StringRecord))

			If FeatureFlags.StringLookup.GetFlag(120) Then Return

			' Each call passes a property set name and a property name from the lookup table;
			' unitType matters only for MeasureValue columns, and isWideText only for String
			' columns.
			AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(10424), FeatureFlags.StringLookup.GetString(10472), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
			AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(10496), FeatureFlags.StringLookup.GetString(10544), ColumnType.String, UnitType.None, True, isModelCube, decodeText, model, identityAndValueList)
			AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(10576), FeatureFlags.StringLookup.GetString(10624), ColumnType.Double, UnitType.None, False, isModelCube, decodeText, model, identityAndValueList)
			AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(10648), FeatureFlags.StringLookup.GetString(10696), ColumnType.String, UnitType.None, True, isModelCube, decodeText, model, identityAndValueList)

		End Sub

        ''' <summary>
        ''' Adds ten mass-measure property columns unless flag 124 is set, in which case none of
        ''' them are added.
        ''' </summary>
        Private Shared Sub AddQuantityProperties(ByVal table As Table, ByVal row As Row, ByVal ParentTableKey As String, ByVal ParentRelationElementNumber As Int64, ByVal isModelCube As Boolean, ByVal decodeText As Boolean, ByVal model As Model, ByVal identityAndValueList As List(Of StringRecords.StringRecord))

            If FeatureFlags.StringLookup.GetFlag(124) Then Return

            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(10726), FeatureFlags.StringLookup.GetString(10776), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(10802), FeatureFlags.StringLookup.GetString(10852), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(10886), FeatureFlags.StringLookup.GetString(10936), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(10968), FeatureFlags.StringLookup.GetString(11018), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11058), FeatureFlags.StringLookup.GetString(11108), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11144), FeatureFlags.StringLookup.GetString(11194), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11224), FeatureFlags.StringLookup.GetString(11274), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11302), FeatureFlags.StringLookup.GetString(11352), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11386), FeatureFlags.StringLookup.GetString(11436), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
            AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11470), FeatureFlags.StringLookup.GetString(11520), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)

        End Sub

        ''' <summary>
        ''' Adds two wide-text string columns and two mass-measure columns, but only when flag 128
        ''' is set.
        ''' </summary>
        Private Shared Sub AddOptionalProperties(ByVal table As Table, ByVal row As Row, ByVal ParentTableKey As String, ByVal ParentRelationElementNumber As Int64, ByVal isModelCube As Boolean, ByVal decodeText As Boolean, ByVal model As Model, ByVal identityAndValueList As List(Of StringRecords.StringRecord))

            If FeatureFlags.StringLookup.GetFlag(128) Then

                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11546), FeatureFlags.StringLookup.GetString(11598), ColumnType.String, UnitType.None, True, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11628), FeatureFlags.StringLookup.GetString(11680), ColumnType.String, UnitType.None, True, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11710), FeatureFlags.StringLookup.GetString(11762), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11786), FeatureFlags.StringLookup.GetString(11838), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)

            End If

        End Sub

        ''' <summary>
        ''' Adds eight columns only when flag 132 is set: the first four are mass measures and the
        ''' last four are plain doubles with no unit.
        ''' </summary>
        Private Shared Sub AddExtraProperties(ByVal table As Table, ByVal row As Row, ByVal ParentTableKey As String, ByVal ParentRelationElementNumber As Int64, ByVal isModelCube As Boolean, ByVal decodeText As Boolean, ByVal model As Model, ByVal identityAndValueList As List(Of StringRecords.StringRecord))

            If FeatureFlags.StringLookup.GetFlag(132) Then

                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11870), FeatureFlags.StringLookup.GetString(11924), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(11950), FeatureFlags.StringLookup.GetString(12004), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(12038), FeatureFlags.StringLookup.GetString(12092), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(12128), FeatureFlags.StringLookup.GetString(12182), ColumnType.MeasureValue, UnitType.Mass, False, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(12218), FeatureFlags.StringLookup.GetString(12272), ColumnType.Double, UnitType.None, False, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(12312), FeatureFlags.StringLookup.GetString(12366), ColumnType.Double, UnitType.None, False, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(12408), FeatureFlags.StringLookup.GetString(12462), ColumnType.Double, UnitType.None, False, isModelCube, decodeText, model, identityAndValueList)
                AddPropertyColumn(table, row, ParentTableKey, ParentRelationElementNumber, FeatureFlags.StringLookup.GetString(12502), FeatureFlags.StringLookup.GetString(12556), ColumnType.Double, UnitType.None, False, isModelCube, decodeText, model, identityAndValueList)

            End If

        End Sub

		''' <summary>
		''' Reads one named attribute of instance ParentRelationElementNumber according to
		''' columnType, and stores it as a single-value cell in the row. The column is created on
		''' demand and identified by property set and property name. Nothing is written when the
		''' attribute cannot be read, so a missing attribute leaves the cell untouched instead of
		''' storing a default.
		''' </summary>
		Private Shared Sub AddPropertyColumn(ByVal table As Table, ByVal row As Row, ByVal ParentTableKey As String, ByVal ParentRelationElementNumber As Int64, ByVal propertySetName As String, ByVal propertyName As String, ByVal columnType As ColumnType, ByVal unitType As UnitType, ByVal isWideText As Boolean, ByVal isModelCube As Boolean, ByVal decodeText As Boolean, ByVal model As Model, ByRef identityAndValueList As List(Of StringRecords.StringRecord))

			Dim column As ColumnBase = Nothing

			Dim identity As SemanticIdentity = Nothing

			Dim identityKey As String = ""
			Dim value As Object = Nothing

			Dim argumentList As String = String.Empty
			Dim instanceNumber As Int64
			Dim numericValue As Double = Nothing
			Dim flagValue As Boolean = Nothing
			Dim record As StringRecords.StringRecord = Nothing
			Dim logicalText As String

			' Flag 136 works as a master switch: when it is not set, no group writes any column,
			' even one whose own group flag allows it.
			If Not FeatureFlags.StringLookup.GetFlag(136) Then Return

			identity = Nothing
			argumentList = String.Empty
			value = Nothing
			' The identity key is computed before any read because it decides both whether a
			' column must be created and which column gets the cell.
			identityKey = GetFlatPropertySingleValueIdentityKey(propertySetName, propertyName, argumentList)

			instanceNumber = 0
			numericValue = Nothing
			flagValue = Nothing

			' A new record is made on every call, but it reaches the list only in the case checked
			' further down.
			record = New StringRecords.StringRecord

			If columnType = ColumnType.String Then
				If isWideText = True Then

					'' Check first for WideString content
					Dim textPointer As Int64 = 0

					' Wide text is read as a pointer using the sdaiUNICODE type and converted to a
					' Unicode string. An empty result leaves value as Nothing.
					If sdaiGetAttrBN(ParentRelationElementNumber, propertyName, sdaiUNICODE, textPointer) Then
						Dim text As String = String.Empty
						' Every character of the lookup string is treated as a separate trim
						' character, and all of them are stripped from both ends of the text.
						Dim trimChars() As Char = FeatureFlags.StringLookup.GetString(12598).ToCharArray
						text = IfcEngineInterop.PointerToUnicodeString(textPointer)
						' A text that is empty, or that becomes empty after trimming, is handled
						' differently: an empty raw result leaves value as Nothing, while text
						' trimmed down to empty is still stored as an empty string.
						If String.IsNullOrEmpty(text) = False Then
							text = text.TrimEnd(trimChars)
							text = text.TrimStart(trimChars)
							value = text
						End If
					End If

				Else

					Dim wideText As String = String.Empty

					' Non-wide text goes through the named-attribute helper, which applies
					' decodeText; a Nothing result means no value, whereas an empty string is kept
					' and written.
					Dim attributeValue As String = IfcEngineInterop.GetNamedAttribute(ParentRelationElementNumber, propertyName, decodeText)
					If attributeValue IsNot Nothing Then
						value = attributeValue
					End If

				End If

			ElseIf columnType = ColumnType.MeasureValue Then

				Dim measureValue As Double = 0
				' MeasureValue and Double attributes are read the same way as sdaiREAL; they
				' differ only in how the column is created and how the cell is wrapped later.
				If sdaiGetAttrBN(ParentRelationElementNumber, propertyName, sdaiREAL, measureValue) Then value = measureValue

			ElseIf columnType = ColumnType.Double Then

				Dim numberValue As Double = 0
				If sdaiGetAttrBN(ParentRelationElementNumber, propertyName, sdaiREAL, numberValue) Then value = numberValue

			ElseIf columnType = ColumnType.Integer Then '"INTEGER"

				Dim countValue As Int64 = 0
				' Integers are read into an Int64 here and narrowed later with CInt, so a stored
				' value outside the Int32 range raises OverflowException when the cell is written.
				If sdaiGetAttrBN(ParentRelationElementNumber, propertyName, sdaiINTEGER, countValue) Then value = countValue

			ElseIf columnType = ColumnType.Boolean Then

				Dim booleanPointer As Int64
				If sdaiGetAttrBN(ParentRelationElementNumber, propertyName, sdaiUNICODE, booleanPointer) Then
					Dim booleanText As String = IfcEngineInterop.PointerToUnicodeString(booleanPointer)
					' The comparison is case-sensitive and exact: only text equal to the lookup
					' string gives True, and any other readable text, including a different
					' casing, gives False.
					If String.Compare(booleanText, FeatureFlags.StringLookup.GetString(12604), False) = 0 Then
						value = True
					Else
						value = False
					End If
				End If

			ElseIf columnType = ColumnType.Logical Then

				logicalText = IfcEngineInterop.GetNamedAttribute(ParentRelationElementNumber, propertyName, decodeText)

				If logicalText IsNot Nothing Then
					' Exactly three lookup strings map to the three LogicalType values. Any other
					' text is reported as a warning naming the text, property and table, and value
					' stays Nothing, so no column or cell is created for it.
					Select Case logicalText
						Case FeatureFlags.StringLookup.GetString(12614)
							value = LogicalType.[True]
						Case FeatureFlags.StringLookup.GetString(12624)
							value = LogicalType.[False]
						Case FeatureFlags.StringLookup.GetString(12634)
							value = LogicalType.Unknown
						Case Else
							Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(FeatureFlags.StringLookup.GetString(12644), logicalText, propertyName, table.Name))
					End Select
				End If

			End If

			If value IsNot Nothing Then

				' Column creation happens only for attributes that actually produced a value, so
				' tables never get empty columns from this routine.
				If table.Columns.Contains(identityKey) = False Then

					' Both branches build the identity from the table name, set name, property
					' name, argument list and column type name against the model cube.
					If isModelCube = True Then

                        identity = GetFlatPropertySingleValueIdentity(table.Name, propertySetName, propertyName, argumentList, columnType.ToString, model.Cube)

					Else

                        identity = GetFlatPropertySingleValueIdentity(table.Name, propertySetName, propertyName, argumentList, columnType.ToString, model.Cube)

					End If

					If columnType <> ColumnType.Unknown Then

                        ' create new column
                        If columnType = ColumnType.MeasureValue Then

                            ' Measure columns are created with the unit type in place of the
                            ' column type; every other kind is created with its column type,
                            ' always as a single-value aggregation.
                            column = table.Columns.Add(identity, unitType, AggregationType.Single)

                        Else

                            column = table.Columns.Add(identity, columnType, AggregationType.Single)

                        End If


                        ' Each newly created column receives the class's shared cached
                        ' classification; existing columns are not reclassified.
                        column.Classifications.Add(_cachedClassification)

                    End If

                End If

                ' get column for render contents
                column = table.Columns(identityKey)

                ' identity is set only when this call created the column, so a record is appended
                ' once per new column, not once per value written. Its fields hold, in order, the
                ' identity key, the value as text, the column type name, the set name, the
                ' property name, the argument list and a fixed lookup string.
                If Not (value Is Nothing) AndAlso Not (identity Is Nothing) Then

                    record._name = identityKey
                    record._type = value.ToString
                    record._path = columnType.ToString
                    record._label = propertySetName

                    record._category = propertyName
                    record._title = argumentList
                    record._description = FeatureFlags.StringLookup.GetString(12722)

                    identityAndValueList.Add(record)

                End If

                'here the data type determines the .addition, so that NULL values are not added and yielding in correct value counting
                If column IsNot Nothing AndAlso row.Cells.Item(column.Key).Status <> CellStatus.Valid Then

                    ' To get this far, the row's cell for this column was not yet valid, so an
                    ' earlier value written for the same set and property name stays in place and
                    ' is not overwritten. For example, if a MeasureValue read of 12.5 arrives
                    ' second, it is dropped.
                    If columnType = ColumnType.String Then

                        row.Cells.Add(column.Key, DirectCast(value, String))

                    ElseIf columnType = ColumnType.Double Then

                        row.Cells.Add(column.Key, DirectCast(value, Double))

                    ElseIf columnType = ColumnType.MeasureValue Then

                        ' The boxed Double is unboxed and wrapped as a MeasureValue with no unit
                        ' conversion here; the column's unit type, Mass for every measure call
                        ' shown, was fixed when the column was created.
                        row.Cells.Add(column.Key, New MeasureValue(DirectCast(value, Double)))

                    ElseIf columnType = ColumnType.Integer Then

                        ' The value arrives boxed as Int64, and CInt converts it to Int32, so for
                        ' example 42 is stored as 42.
                        row.Cells.Add(column.Key, CInt(value))

                    ElseIf columnType = ColumnType.Boolean Then

                        row.Cells.Add(column.Key, DirectCast(value, Boolean))

                    ElseIf columnType = ColumnType.Logical Then

                        row.Cells.Add(column.Key, DirectCast(value, LogicalType))

                    End If

                End If

			End If

		End Sub

	End Class
End Namespace
