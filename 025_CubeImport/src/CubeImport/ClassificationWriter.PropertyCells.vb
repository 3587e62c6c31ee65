' Turns the property and quantity containers attached to a model instance into typed cells on a
' data-cube row, and records each resolved value as an attribute identity for the caller.
' ImportRowElements checks the instance's class and does one of three things: it walks an
' aggregate of member instances, it reads real-valued quantities with a unit chosen by each
' quantity's class, or it hands the whole instance to a column-building routine. Single values go
' through ResolveSemanticIdentity, which reads the value and its type path, finds or creates the
' semantic identity and column, and then calls AddCellValue. A shared string pool dictionary lets
' equal strings reuse one pool index.
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Namespace CubeImport
Partial Friend Class ClassificationWriter

    ''' <summary>
    ''' Dispatches on the instance's class name, compared case-insensitively by upper-casing both
    ''' sides. Every ElementKey built here pairs the property-set name with an element handle. A
    ''' class that matches none of the branches produces no cells and adds nothing to
    ''' identityAndValueList.
    ''' </summary>
    Private Shared Sub ImportRowElements(ByVal instance As Long, ByVal pRow As Row, ByVal classification As ClassificationBase, ByVal dataModel As Model, ByVal structured As Boolean, ByVal deep As Boolean, ByVal identityAndValueList As List(Of AttributeIdentity), ByRef definedByProperties As Dictionary(Of ElementKey, CellSpec), ByRef propertiesDic As Dictionary(Of ElementKey, CellSpec), ByRef stringPoolIndex As Dictionary(Of String, Integer), ByRef semanticIdentityDictionary As Dictionary(Of String, SemanticIdentity))
        Dim valueClass As String
        Dim valueClassId As Long
        Dim propertySetInstance As String = String.Empty

        valueClassId = 0
        valueClass = String.Empty

        ' The set name becomes the first half of each key and the IdentityKey1 of each recorded
        ' identity.
        propertySetInstance = ReadNamedAttribute(instance, StringResources.StringResources.GetString(9888), deep)

        ' The resource fallback means keys and identities built below never carry an empty set
        ' name.
        If String.IsNullOrEmpty(propertySetInstance) Then
            propertySetInstance = StringResources.StringResources.GetString(9900)
        End If

        valueClassId = 0
        valueClass = String.Empty
        ' engiGetInstanceClassInfo yields a pointer to the class name, converted by
        ' AnsiPointerToString. The ElseIf chain below tests this value once. Reassigning
        ' valueClass inside a branch for each member therefore does not change which branch runs.
        valueClassId = IfcEngine.engiGetInstanceClassInfo(instance)
        valueClass = AnsiPointerToString(valueClassId)

        Dim propertySourceName As String

        If valueClass.ToUpper = StringResources.StringResources.GetString(9922).ToUpper Then

            Dim returnSingleValue As Long = 0

            Dim [of] As Long = instance
            propertySourceName = StringResources.StringResources.GetString(9954)
            ' A zero return means the aggregate attribute could not be read as an aggregate, so
            ' the whole branch is skipped.
            If IfcEngine.sdaiGetAttrBN([of], propertySourceName, IfcEngine.sdaiAGGR, returnSingleValue) <> 0 Then

                Dim valueListMemberCount As Long
                Dim m As Long
                valueListMemberCount = 0
                m = 0
                valueListMemberCount = IfcEngine.sdaiGetMemberCount(returnSingleValue)
                ' With a member count of 0, the loop body never runs.
                For m = 0 To valueListMemberCount - 1

                    Dim valueElement As Long = 0
                    ' Declared afresh for each member, so a value resolved for one member is never
                    ' recorded again for the next.
                    Dim identityAndValue As AttributeIdentity = Nothing

                    ' The member is read as an instance handle. A 0 handle means no instance was
                    ' returned, and the member is skipped below.
                    IfcEngine.engiGetAggrElement(returnSingleValue, m, IfcEngine.sdaiINSTANCE, valueElement)

                    If valueElement <> 0 Then

                        valueClassId = 0
                        valueClass = String.Empty
                        valueClassId = IfcEngine.engiGetInstanceClassInfo(valueElement)
                        valueClass = AnsiPointerToString(valueClassId)
                        Dim valueProperty As New ElementKey(propertySetInstance, valueElement)

                        If valueClass.ToUpper = StringResources.StringResources.GetString(9984).ToUpper Then

                            Dim valueCell As CellSpec = Nothing
                            ' ResolveSemanticIdentity fills identityAndValue only when it resolves
                            ' a value and an identity. An empty IdentityKey2 afterwards marks a
                            ' member that produced nothing.
                            ResolveSemanticIdentity(valueElement, valueProperty, pRow.Table, pRow, propertySetInstance, structured, dataModel, deep, identityAndValue, stringPoolIndex, semanticIdentityDictionary)
                            If Not String.IsNullOrEmpty(identityAndValue.IdentityKey2) Then
                                ' Members that resolve to an entry the list already contains are
                                ' not added twice.
                                If Not identityAndValueList.Contains(identityAndValue) Then
                                    identityAndValueList.Add(identityAndValue)
                                End If
                            End If

                        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10032).ToUpper Then
                            ' This and the next branch receive identityAndValueList and the
                            ' dictionaries themselves, so they record their own results; no check
                            ' follows them here.
                            CollectEntityQuantities(valueElement, instance, pRow.Table, pRow, propertySetInstance, structured, dataModel, deep, identityAndValueList, definedByProperties, propertiesDic, stringPoolIndex, semanticIdentityDictionary)

                        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10072).ToUpper Then
                            AddQuantityValues(valueElement, instance, pRow.Table, pRow, propertySetInstance, structured, dataModel, deep, identityAndValueList, definedByProperties, propertiesDic, stringPoolIndex, semanticIdentityDictionary)
                        End If
                    End If
                Next m
            End If

        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10116).ToUpper Then

            Dim returnQuantities As Long = 0

            Dim [of] As Long = instance
            propertySourceName = StringResources.StringResources.GetString(10156)
            If IfcEngine.sdaiGetAttrBN([of], propertySourceName, IfcEngine.sdaiAGGR, returnQuantities) <> 0 Then

                Dim quantityCount As Long
                Dim q As Long
                quantityCount = 0
                q = 0
                quantityCount = IfcEngine.sdaiGetMemberCount(returnQuantities)
                ' Uses While with a manual counter rather than For. The increment below must be
                ' reached on every path or the loop never ends.
                While q < quantityCount

                    Dim quantityElement As Long = 0
                    Dim identityAndValue As AttributeIdentity = Nothing

                    ' As above, a zero handle is skipped, but the identity check after the
                    ' increment still runs for it and finds an empty key.
                    IfcEngine.engiGetAggrElement(returnQuantities, q, IfcEngine.sdaiINSTANCE, quantityElement)

                    If quantityElement <> 0 Then

                        Dim quantityProperty As New ElementKey(propertySetInstance, quantityElement)
                        Dim quantityCell As CellSpec = Nothing
                        Dim returnDoubleValue As Double = 0

                        valueClassId = 0
                        valueClass = String.Empty
                        valueClassId = IfcEngine.engiGetInstanceClassInfo(quantityElement)
                        valueClass = AnsiPointerToString(valueClassId)

                        ' Each quantity class pairs its own resource-named real attribute with one
                        ' UnitType. For example, a member of this first class whose attribute
                        ' reads 2.5 is passed to AddMeasureCell as 2.5 with UnitType.Length. A
                        ' class matching none of the six names adds no cell.
                        If valueClass.ToUpper = StringResources.StringResources.GetString(10180).ToUpper Then
                            Dim quantityInstance As Long = quantityElement
                            propertySourceName = StringResources.StringResources.GetString(10216)
                            ' sdaiREAL asks for the attribute as a Double. A zero return, such as
                            ' for an unset attribute, leaves no cell and an empty identity.
                            If IfcEngine.sdaiGetAttrBN(quantityInstance, propertySourceName, IfcEngine.sdaiREAL, returnDoubleValue) <> 0 Then
                                AddMeasureCell(quantityElement, quantityProperty, returnDoubleValue, pRow.Table, pRow, propertySetInstance, UnitType.Length, structured, dataModel, deep, identityAndValue, semanticIdentityDictionary)
                            End If

                        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10240).ToUpper Then
                            Dim quantityInstance As Long = quantityElement
                            propertySourceName = StringResources.StringResources.GetString(10278)
                            If IfcEngine.sdaiGetAttrBN(quantityInstance, propertySourceName, IfcEngine.sdaiREAL, returnDoubleValue) <> 0 Then
                                AddMeasureCell(quantityElement, quantityProperty, returnDoubleValue, pRow.Table, pRow, propertySetInstance, UnitType.Area, structured, dataModel, deep, identityAndValue, semanticIdentityDictionary)
                            End If

                        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10304).ToUpper Then
                            Dim quantityInstance As Long = quantityElement
                            propertySourceName = StringResources.StringResources.GetString(10338)
                            If IfcEngine.sdaiGetAttrBN(quantityInstance, propertySourceName, IfcEngine.sdaiREAL, returnDoubleValue) <> 0 Then
                                AddMeasureCell(quantityElement, quantityProperty, returnDoubleValue, pRow.Table, pRow, propertySetInstance, UnitType.Volume, structured, dataModel, deep, identityAndValue, semanticIdentityDictionary)
                            End If

                        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10360).ToUpper Then
                            Dim quantityInstance As Long = quantityElement
                            propertySourceName = StringResources.StringResources.GetString(10398)
                            If IfcEngine.sdaiGetAttrBN(quantityInstance, propertySourceName, IfcEngine.sdaiREAL, returnDoubleValue) <> 0 Then
                                AddMeasureCell(quantityElement, quantityProperty, returnDoubleValue, pRow.Table, pRow, propertySetInstance, UnitType.Count, structured, dataModel, deep, identityAndValue, semanticIdentityDictionary)
                            End If

                        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10424).ToUpper Then
                            Dim quantityInstance As Long = quantityElement
                            propertySourceName = StringResources.StringResources.GetString(10462)
                            If IfcEngine.sdaiGetAttrBN(quantityInstance, propertySourceName, IfcEngine.sdaiREAL, returnDoubleValue) <> 0 Then
                                AddMeasureCell(quantityElement, quantityProperty, returnDoubleValue, pRow.Table, pRow, propertySetInstance, UnitType.Mass, structured, dataModel, deep, identityAndValue, semanticIdentityDictionary)
                            End If

                        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10488).ToUpper Then
                            Dim quantityInstance As Long = quantityElement
                            propertySourceName = StringResources.StringResources.GetString(10522)
                            If IfcEngine.sdaiGetAttrBN(quantityInstance, propertySourceName, IfcEngine.sdaiREAL, returnDoubleValue) <> 0 Then
                                AddMeasureCell(quantityElement, quantityProperty, returnDoubleValue, pRow.Table, pRow, propertySetInstance, UnitType.Time, structured, dataModel, deep, identityAndValue, semanticIdentityDictionary)
                            End If
                        End If
                    End If

                    ' The increment sits before the identity check so that no earlier branch can
                    ' skip it.
                    q += 1

                    ' Runs for every member, including skipped and failed ones; the empty-key test
                    ' filters those out.
                    If Not String.IsNullOrEmpty(identityAndValue.IdentityKey2) Then
                        If Not identityAndValueList.Contains(identityAndValue) Then
                            identityAndValueList.Add(identityAndValue)
                        End If
                    End If
                End While
            End If

        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10544).ToUpper Then
            ' The remaining classes hand the whole instance to a column routine. These are the
            ' only branches that pass the classification.
            AddFlatPropertyColumns(pRow.Table, pRow, valueClass, instance, structured, deep, classification, dataModel, identityAndValueList)

        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10592).ToUpper Then
            AddQuantityColumns(pRow.Table, pRow, valueClass, instance, structured, deep, classification, dataModel, identityAndValueList)

        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10642).ToUpper Then
            AddDescriptiveColumns(pRow.Table, pRow, valueClass, instance, structured, deep, classification, dataModel, identityAndValueList)

        ElseIf valueClass.ToUpper = StringResources.StringResources.GetString(10694).ToUpper Then
            AddPropertyColumns(pRow.Table, pRow, valueClass, instance, structured, deep, classification, dataModel, identityAndValueList)

        End If

    End Sub


    ''' <summary>
    ''' Two-level lookup: the cache is tried first, then propertiesDic. A hit found only in
    ''' propertiesDic is copied into the cache, so the next lookup of the same key succeeds at the
    ''' first level. Add cannot meet a duplicate here because the key was just missing from the
    ''' cache. For example, the first call for key K found in propertiesDic adds K to the cache and
    ''' returns True, and a second call for K returns True from the cache alone. On a miss in both,
    ''' it returns False and spec holds whatever the last TryGetValue left in it.
    ''' </summary>
    Private Shared Function TryGetCachedProperty(ByVal key As ElementKey, ByVal propertiesDic As Dictionary(Of ElementKey, CellSpec), ByRef cache As Dictionary(Of ElementKey, CellSpec), ByRef spec As CellSpec) As Boolean
        If Not cache.TryGetValue(key, spec) Then
            If propertiesDic.TryGetValue(key, spec) Then
                cache.Add(key, spec)
                Return True
            End If
        Else
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Reads one single property value and its name from the instance, works out its column type,
    ''' unit and category from the value and its type path, finds or creates the semantic identity,
    ''' then writes the cell. Each early exit leaves identityAndValue untouched, which the caller
    ''' detects through an empty IdentityKey2.
    ''' </summary>
    Private Shared Sub ResolveSemanticIdentity(ByVal instance As Long, ByVal valueProperty As ElementKey, ByVal pTable As Table, ByVal pRow As Row, ByVal propertySet As String, ByVal structured As Boolean, ByVal dataModel As Model, ByVal deep As Boolean, ByRef identityAndValue As AttributeIdentity, ByRef stringPoolIndex As Dictionary(Of String, Integer), ByRef semanticIdentityDictionary As Dictionary(Of String, SemanticIdentity))
        Dim adbValue As Long
        Dim isMeasure As Boolean
        Dim propertyIdentity As SemanticIdentity = Nothing
        Dim unit As UnitType
        Dim value As Object
        Dim propertyName As String
        Dim valueType As ColumnType
        Dim category As String
        Dim aggregation As AggregationType
        Dim typePath As String

        isMeasure = False
        propertyName = String.Empty
        value = Nothing
        typePath = String.Empty
        category = String.Empty
        propertyName = ReadNamedAttribute(instance, StringResources.StringResources.GetString(10748), deep)
        adbValue = 0
        Dim attributeName As String = StringResources.StringResources.GetString(10760)
        ' The value is fetched as an ADB handle. A failed read and a zero handle both end the
        ' method before any column or cell is touched.
        If IfcEngine.sdaiGetAttrBN(instance, attributeName, sdaiADB, adbValue) = 0 OrElse adbValue = 0 Then
            Exit Sub
        End If
        ' ReadAttributeValue fills value from the ADB. Nothing means no usable value was found.
        ReadAttributeValue(deep, value, adbValue)

        If value Is Nothing Then
            Exit Sub
        End If

        valueType = ColumnType.Unknown
        ' Default category, handed to ResolveColumnType and GetOrCreatePropertyIdentity and then
        ' copied into the identity record.
        category = StringResources.StringResources.GetString(10788)

        aggregation = AggregationType.Unknown
        ' Reads the type path at index 0 of the ADB. It drives type resolution and is stored as
        ' the identity's Detail.
        typePath = ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0))
        ' A False result means the value's type could not be mapped to a column, so nothing is
        ' recorded.
        If Not ResolveColumnType(valueType, aggregation, unit, isMeasure, value, typePath, category) Then
            Exit Sub
        End If

        propertyIdentity = GetOrCreatePropertyIdentity(instance, pTable, propertySet, structured, dataModel, semanticIdentityDictionary, isMeasure, propertyName, typePath, category)

        ' The identity record is filled only when an identity exists. Its key comes from the
        ' identity's SourceKey, its value is stored as text, and its Origin is a fixed resource
        ' string.
        If value IsNot Nothing AndAlso propertyIdentity IsNot Nothing Then
            identityAndValue.IdentityKey2 = propertyIdentity.SourceKey
            identityAndValue.Value = value.ToString()
            identityAndValue.Category = category
            identityAndValue.Detail = typePath
            identityAndValue.IdentityKey1 = propertySet
            identityAndValue.TypeName = propertyName
            identityAndValue.Origin = StringResources.StringResources.GetString(10806)
        End If

        ' The column is always requested as single-valued, whatever aggregation ResolveColumnType
        ' reported. The unit comes from that same resolution.
        Dim column As ColumnBase = GetOrAddColumn(pTable, valueType, AggregationType.Single, unit, propertyIdentity)
        ' GetOrAddColumn returns Nothing when the column is missing and cannot be created. The
        ' identity record above is still kept in that case.
        If column Is Nothing Then
            Exit Sub
        End If

        AddCellValue(pTable, pRow, propertySet, stringPoolIndex, valueType, AggregationType.Single, column, propertyName, value)

    End Sub


    ''' <summary>
    ''' Writes one value into the row under the given column, choosing the cell kind from the
    ''' aggregation, the column's type and the value's type. Every mismatch reports a warning naming
    ''' the set, the property and the table, and adds no cell. A valueType not covered by any
    ''' branch, such as Unknown, adds nothing and reports nothing.
    ''' </summary>
    Private Shared Sub AddCellValue(ByVal pTable As Table, ByVal pRow As Row, ByVal propertySet As String, ByVal stringPoolIndex As Dictionary(Of String, Integer), ByVal valueType As ColumnType, ByVal aggregation As AggregationType, ByVal column As ColumnBase, ByVal propertyName As String, ByVal value As Object)
        Dim measure As MeasureValue
        Dim poolIndex As Integer
        Dim newCell As Cell

        If aggregation = AggregationType.Single Then
            ' The measure-column test comes before the type-mismatch test, so Double and Integer
            ' values are accepted into a measure column by wrapping them in a MeasureValue.
            If column.ColumnType = ColumnType.MeasureValue Then
                measure = Nothing
                If valueType = ColumnType.MeasureValue Then
                    measure = New MeasureValue(DirectCast(value, Double))
                ElseIf valueType = ColumnType.Double Then
                    measure = New MeasureValue(DirectCast(value, Double))
                ElseIf valueType = ColumnType.Integer Then
                    ' The boxed integer is unboxed with CInt before widening to Double. For
                    ' example, 12 becomes a measure of 12.0.
                    measure = New MeasureValue(CDbl(CInt(value)))
                End If

                ' Any other value type sent to a measure column leaves measure as Nothing and ends
                ' in a warning.
                If measure Is Nothing Then
                    Dim message As String = StringResources.StringResources.GetString(10832)
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(message, valueType, propertySet, propertyName, pTable.Name))
                Else
                    pRow.Cells.AddUnsafe(column, measure)
                End If

            ElseIf column.ColumnType <> valueType Then
                Dim message As String = StringResources.StringResources.GetString(10980)
                Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(message, valueType.ToString(), column.ColumnType, propertySet, propertyName, pTable.Name))

            ElseIf valueType = ColumnType.String Then
                poolIndex = 0
                ' Equal strings share one pool index. For example, the first "Concrete" adds a new
                ' cell and stores that cell's StringValue index under "Concrete", and a later
                ' "Concrete" adds a cell that points at the same index.
                If stringPoolIndex.TryGetValue(DirectCast(value, String), poolIndex) Then
                    pRow.Cells.AddStringCellWithIndex(column.Key, poolIndex)
                Else
                    newCell = pRow.Cells.Add(column.Key, DirectCast(value, String))
                    stringPoolIndex.Add(DirectCast(value, String), DirectCast(newCell.Value, StringValue).Index)
                End If

            ElseIf valueType = ColumnType.Double Then
                pRow.Cells.AddUnsafe(column, DirectCast(value, Double))

            ElseIf valueType = ColumnType.Integer Then
                ' Integer cells hold 32-bit values: 2147483647 is written, while 3000000000 or
                ' -3000000000 produces a warning and no cell.
                If CLng(value) <= 2147483647 AndAlso CLng(value) >= -2147483648 Then
                    pRow.Cells.AddUnsafe(column, Convert.ToInt32(value))
                Else
                    Dim message As String = StringResources.StringResources.GetString(11108)
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(message, value.ToString(), propertySet, propertyName, pTable.Name))
                End If

            ElseIf valueType = ColumnType.Boolean Then
                ' Boolean and Logical values are unboxed directly, so the value must already hold
                ' exactly that type.
                pRow.Cells.AddUnsafe(column, DirectCast(value, Boolean))

            ElseIf valueType = ColumnType.Logical Then
                pRow.Cells.AddUnsafe(column, DirectCast(value, LogicalType))
            End If

        ElseIf aggregation = AggregationType.List Then
            If column.ColumnType = ColumnType.MeasureValue Then
                pRow.Cells.Add(column.Key, DirectCast(value, MeasureValueList))

            ElseIf column.ColumnType <> valueType Then
                Dim message As String = StringResources.StringResources.GetString(11244)
                Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(message, valueType.ToString(), column.ColumnType, propertySet, propertyName, pTable.Name))

            ElseIf valueType = ColumnType.String Then
                pRow.Cells.Add(column.Key, DirectCast(value, StringValueList))

            ElseIf valueType = ColumnType.Double Then
                pRow.Cells.Add(column.Key, DirectCast(value, DoubleValueList))

            ElseIf valueType = ColumnType.Integer Then
                pRow.Cells.Add(column.Key, DirectCast(value, IntegerValueList))

            ElseIf valueType = ColumnType.Boolean Then
                pRow.Cells.Add(column.Key, DirectCast(value, BooleanValueList))

            ElseIf valueType = ColumnType.Logical Then
                pRow.Cells.Add(column.Key, DirectCast(value, LogicalValueList))
            End If
        End If

    End Sub


    ''' <summary>
    ''' Looks up the column by the identity's Key and creates it only when it is missing and both
    ''' the type and the aggregation are known. Otherwise it returns the existing column or Nothing.
    ''' </summary>
    Private Shared Function GetOrAddColumn(ByVal pTable As Table, ByVal valueType As ColumnType, ByVal aggregation As AggregationType, ByVal unit As UnitType, ByVal identity As SemanticIdentity) As ColumnBase
        Dim column As ColumnBase = Nothing

        column = pTable.Columns(identity.Key)
        ' The And evaluates both comparisons. A column is added only when neither the type nor the
        ' aggregation is Unknown.
        If column Is Nothing AndAlso (valueType <> ColumnType.Unknown And aggregation <> AggregationType.Unknown) Then
            If valueType = ColumnType.MeasureValue Then
                ' Measure columns are created from the unit rather than from a value type. All
                ' other columns take the value type.
                column = pTable.Columns.Add(identity, unit, aggregation)
            Else
                column = pTable.Columns.Add(identity, valueType, aggregation)
            End If
        End If

        Return column
    End Function

End Class
End Namespace
