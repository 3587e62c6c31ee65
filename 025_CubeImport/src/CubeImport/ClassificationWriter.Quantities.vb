' Reads quantity data from IFC instances through the IfcEngine API and writes it into data cube
' tables as columns and cells. CollectEntityQuantities walks an instance's aggregate of related
' instances: it resolves identities for members of one class and recurses into members of another
' class, carrying the same accumulators down so every level adds to one shared result.
' AddQuantityValues reads an aggregate of values, buckets them by resolved column type, and writes
' one bucket into a single-aggregation column. AddMeasureCell writes one measure value under a
' cached identity. IsClassifiedAs checks whether an entity's table carries a given classification.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Namespace CubeImport
Partial Friend Class ClassificationWriter

#Region "Set Attributes"
    ''' <summary>
    ''' Walks the aggregate attribute named by resource 13584 on instance; if the attribute cannot
    ''' be read as an aggregate, nothing is collected.
    ''' </summary>
    Private Shared Sub CollectEntityQuantities(ByVal instance As Int64, ByVal typeInstance As Int64, ByVal table As Table, ByVal element As Row, ByVal columnName As String, ByVal useFlatQuantities As Boolean, ByVal model As Model, ByVal unicode As Boolean, ByRef identityList As List(Of AttributeIdentity), ByRef cellSpecs As Dictionary(Of ElementKey, CellSpec), ByRef typeCellSpecs As Dictionary(Of ElementKey, CellSpec), ByRef ordinates As Dictionary(Of String, Integer), ByRef identitiesByKey As Dictionary(Of String, SemanticIdentity))

        Dim refAggregate As Int64 = 0
        Dim refInternalClass As Int64 = 0
        Dim refInternalClassName As String = String.Empty

        If IfcEngine.sdaiGetAttrBN(instance, StringResources.GetString(13584), IfcEngine.sdaiAGGR, refAggregate) = 0 Then Exit Sub

        Dim limit As Int64 = 0
        Dim c As Int64 = 0

        limit = IfcEngine.sdaiGetMemberCount(refAggregate)

        ' The counter is only advanced at the bottom of the loop, so every path through the body
        ' must fall through to that increment.
        While c < limit

            Dim refLong As Int64 = 0
            Dim identity As AttributeIdentity = Nothing

            IfcEngine.engiGetAggrElement(refAggregate, c, IfcEngine.sdaiINSTANCE, refLong)

            ' A zero handle means the member is not an instance and is skipped.
            If Not refLong = 0 Then

                refInternalClass = 0
                refInternalClassName = String.Empty

                ' The class name is compared after upper-casing both sides, so the match ignores
                ' case.
                refInternalClass = IfcEngine.engiGetInstanceClassInfo(refLong)
                refInternalClassName = AnsiPointerToString(refInternalClass)

                Dim re As New ElementKey(columnName, refLong)

                If refInternalClassName.ToUpper() = StringResources.GetString(13614).ToUpper() Then

                    ' ResolveSemanticIdentity fills identity by reference; it is added to
                    ' identityList only when it has a non-empty IdentityKey2 and is not already
                    ' contained, so repeated members do not duplicate entries.
                    ResolveSemanticIdentity(refLong, re, table, element, columnName, useFlatQuantities, model, unicode, identity, ordinates, identitiesByKey)

                    If Not (String.IsNullOrEmpty(identity.IdentityKey2) OrElse identityList.Contains(identity)) Then
                        identityList.Add(identity)
                    End If

                ElseIf refInternalClassName.ToUpper() = StringResources.GetString(13662).ToUpper() Then

                    Dim attributeValue As String = String.Empty
                    ' For the second class the member is followed only when its attribute named by
                    ' resource 13702 holds one of two resource values; only attributeValue is
                    ' upper-cased, the resource strings are compared as stored.
                    attributeValue = ReadNamedAttribute(refLong, StringResources.GetString(13702), unicode)

                    If Not String.IsNullOrEmpty(attributeValue) AndAlso (attributeValue.ToUpper() = StringResources.GetString(13724) Or attributeValue.ToUpper() = StringResources.GetString(13738)) Then
                        ' The recursive call receives the nested instance but the same
                        ' typeInstance and accumulators, so nested results merge into the caller's
                        ' lists and dictionaries.
                        CollectEntityQuantities(refLong, typeInstance, table, element, columnName, useFlatQuantities, model, unicode, identityList, cellSpecs, typeCellSpecs, ordinates, identitiesByKey)
                    End If

                End If

            End If

            c += 1

        End While

    End Sub

    ''' <summary>
    ''' Reads the quantity name and the value aggregate named by resource 13766, converts each value
    ''' to a cube value, and writes the non-empty values of one type into the element's row; nothing
    ''' is written if the aggregate cannot be read.
    ''' </summary>
    Private Shared Sub AddQuantityValues(ByVal instance As Int64, ByVal typeInstance As Int64, ByVal table As Table, ByVal element As Row, ByVal columnName As String, ByVal useFlatQuantities As Boolean, ByVal model As Model, ByVal unicode As Boolean, ByRef identityList As List(Of AttributeIdentity), ByRef cellSpecs As Dictionary(Of ElementKey, CellSpec), ByRef typeCellSpecs As Dictionary(Of ElementKey, CellSpec), ByRef ordinates As Dictionary(Of String, Integer), ByRef identitiesByKey As Dictionary(Of String, SemanticIdentity))

        Dim refAggregate As Int64 = 0
        Dim quantityName As String = String.Empty
        Dim dcColumn As ColumnBase = Nothing
        Dim typeFlag As Boolean = False
        Dim typePath As String = String.Empty
        Dim valueTypeName As String = String.Empty
        Dim dcColumnType As ColumnType = Nothing
        Dim aggregation As AggregationType = Nothing
        Dim unit As UnitType

        ' One list per column type; values are routed here by ResolveColumnType, and only one list
        ' is written at the end.
        Dim booleanValues As New BooleanValueList()
        Dim doubleValues As New DoubleValueList()
        Dim integerValues As New IntegerValueList()
        Dim logicalValues As New LogicalValueList()
        Dim measureValues As New MeasureValueList()
        Dim stringValues As New StringValueList()

        quantityName = ReadNamedAttribute(instance, StringResources.GetString(13754), unicode)

        If IfcEngine.sdaiGetAttrBN(instance, StringResources.GetString(13766), IfcEngine.sdaiAGGR, refAggregate) = 0 Then Exit Sub

        Dim limit As Int64 = 0
        Dim c As Int64 = 0

        limit = IfcEngine.sdaiGetMemberCount(refAggregate)

        While c < limit

            Dim refValue As Int64 = 0

            ' Members are read as ADB handles so the value and its type path can be inspected
            ' separately.
            IfcEngine.engiGetAggrElement(refAggregate, c, sdaiADB, refValue)

            If Not refValue = 0 Then

                Dim dcmeasure As MeasureValue = Nothing
                Dim value As Object = Nothing

                ReadAttributeValue(unicode, value, refValue)

                ' The increment is repeated before Continue While because the loop's own increment
                ' at the bottom would be skipped, which would loop forever on the same member.
                If value Is Nothing Then c += 1 : Continue While

                dcColumnType = Nothing
                ' valueTypeName and the column type are reset for every member so
                ' ResolveColumnType does not see the previous member's result.
                valueTypeName = StringResources.GetString(13790)
                aggregation = Nothing
                typePath = ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(refValue, 0))

                ' ResolveColumnType decides the column type, aggregation, unit and typeFlag from
                ' the value and its type path; members it rejects are skipped.
                If Not ResolveColumnType(dcColumnType, aggregation, unit, typeFlag, value, typePath, valueTypeName) Then c += 1 : Continue While

                If dcColumnType = ColumnType.Boolean Then
                    booleanValues.AddItem(DirectCast(value, Boolean))

                ElseIf dcColumnType = ColumnType.Double Then
                    doubleValues.AddItem(DirectCast(value, Double))

                ElseIf dcColumnType = ColumnType.Integer Then

                    ' 2147483647 is Int32.MaxValue. Values outside the Int32 range are reported as a
                    ' warning and skipped rather than overflowing CInt.
                    If CLng(value) <= 2147483647L AndAlso CLng(value) >= -2147483648L Then
                        ' Example: a value of 42 passes both bounds and is stored as Int32 42,
                        ' while 3000000000 exceeds the upper bound and goes to the warning branch.
                        integerValues.AddItem(CInt(value))
                    Else
                        Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(StringResources.GetString(13808), value.ToString(), columnName, quantityName, table.Name))
                    End If

                ElseIf dcColumnType = ColumnType.Logical Then
                    logicalValues.AddItem(New LogicalValue(DirectCast(value, LogicalType)))

                ElseIf dcColumnType = ColumnType.MeasureValue Then

                    ' A measure may arrive as Double or Long; a Long such as 5 becomes 5.0, any
                    ' other type leaves dcmeasure empty.
                    If TypeOf value Is Double Then
                        dcmeasure = New MeasureValue(DirectCast(value, Double))
                    ElseIf TypeOf value Is Long Then
                        dcmeasure = New MeasureValue(CDbl(CLng(value)))
                    End If

                    If dcmeasure Is Nothing Then
                        Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(StringResources.GetString(13944), dcColumnType, columnName, quantityName, table.Name))
                    Else
                        measureValues.AddItem(CDbl(value))
                    End If

                ElseIf dcColumnType = ColumnType.String Then
                    stringValues.AddItem(DirectCast(value, String))

                End If

            End If

            c += 1

        End While

        ' Built after the loop, so the identity, and the column type used below, come from the
        ' last member that was resolved.
        Dim dcIdentity As SemanticIdentity = GetOrCreatePropertyIdentity(instance, table, columnName, useFlatQuantities, model, identitiesByKey, typeFlag, quantityName, typePath, valueTypeName)

        '... Get column
        dcColumn = GetOrAddColumn(table, dcColumnType, AggregationType.[Single], unit, dcIdentity)

        If dcColumn Is Nothing Then Exit Sub

        ' The lists are checked in a fixed order and only the first non-empty one is written; for
        ' example if both doubleValues and stringValues hold items, only the doubles reach the
        ' cell.
        If booleanValues.Count > 0 Then
            AddCellValue(table, element, columnName, ordinates, dcColumnType, AggregationType.[Single], dcColumn, quantityName, booleanValues)
        ElseIf doubleValues.Count > 0 Then
            AddCellValue(table, element, columnName, ordinates, dcColumnType, AggregationType.[Single], dcColumn, quantityName, doubleValues)
        ElseIf integerValues.Count > 0 Then
            AddCellValue(table, element, columnName, ordinates, dcColumnType, AggregationType.[Single], dcColumn, quantityName, integerValues)
        ElseIf logicalValues.Count > 0 Then
            AddCellValue(table, element, columnName, ordinates, dcColumnType, AggregationType.[Single], dcColumn, quantityName, logicalValues)
        ElseIf measureValues.Count > 0 Then
            AddCellValue(table, element, columnName, ordinates, dcColumnType, AggregationType.[Single], dcColumn, quantityName, measureValues)
        ElseIf stringValues.Count > 0 Then
            AddCellValue(table, element, columnName, ordinates, dcColumnType, AggregationType.[Single], dcColumn, quantityName, stringValues)
        End If

    End Sub

    ''' <summary>
    ''' Writes one measure value into the element's row under an identity derived from category and
    ''' the quantity name, creating the identity and column on first use, and fills the caller's
    ''' identity with the same key and values.
    ''' </summary>
    Private Shared Sub AddMeasureCell(ByVal instance As Int64, ByVal key As ElementKey, ByVal value As Double, ByVal table As Table, ByVal element As Row, ByVal category As String, ByVal unit As UnitType, ByVal useFlatQuantities As Boolean, ByVal model As Model, ByVal unicode As Boolean, ByRef identity As AttributeIdentity, ByRef identitiesByKey As Dictionary(Of String, SemanticIdentity))

        Dim dcColumn As ColumnBase = Nothing
        Dim dcID As SemanticIdentity = Nothing
        Dim identityKey As String = Nothing
        Dim quantityName As String = String.Empty
        Dim identityType As String = Nothing

        quantityName = ReadNamedAttribute(instance, StringResources.GetString(14092), unicode)

        ' An empty quantity name falls back to resource 14104 so the identity key is never built
        ' from an empty name.
        If String.IsNullOrEmpty(quantityName) Then
            quantityName = StringResources.GetString(14104)
        End If

        ' The table's source identity type is used as-is unless it equals resource 14118, in which
        ' case resource 14160 is used.
        identityType = CStr(table.Identities.SourceIdentity.IdentityType)

        If identityType = StringResources.GetString(14118) Then
            identityType = StringResources.GetString(14160)
        End If

        '... Get type for object attribute
        If useFlatQuantities Then
            identityKey = Identities.GetFlatQuantityIdentityKeyForType(category, quantityName)

        Else
            identityKey = Identities.GetFlatQuantityIdentityKeyForType(category, quantityName)

        End If

        ' identitiesByKey caches identities across calls; Add runs only after TryGetValue fails,
        ' so a key is never added twice.
        If identitiesByKey.TryGetValue(identityKey, dcID) = False Then

            If useFlatQuantities Then
                dcID = Identities.GetFlatQuantityIdentityForType(identityType, category, quantityName, unit.ToString, model)

            Else
                dcID = Identities.GetFlatQuantityIdentityForType(identityType, category, quantityName, unit.ToString, model)

            End If

            identitiesByKey.Add(identityKey, dcID)

        End If

        ' The caller's identity is only filled when an identity exists; otherwise it keeps
        ' whatever it held.
        If Not dcID Is Nothing Then

            identity.IdentityKey2 = identityKey
            identity.Value = value.ToString
            identity.Category = unit.ToString
            identity.IdentityKey1 = category
            identity.TypeName = quantityName
            identity.Origin = StringResources.GetString(14178)
        End If

        '... Get column
        dcColumn = table.Columns(identityKey)

        ' The column is looked up by identity key and created with the identity and unit only when
        ' absent, so repeated calls reuse one column.
        If dcColumn Is Nothing Then
            dcColumn = table.Columns.Add(dcID, unit)
        End If

        If dcColumn Is Nothing Then Exit Sub

        element.Cells.Add(dcColumn.Key, New MeasureValue(value))

    End Sub

    ''' <summary>
    ''' Returns True only when the entity maps to a non-empty table key, that table exists in the
    ''' model, and the table's classifications contain the classification found under the
    ''' inheritance hierarchy key of resource 14212.
    ''' </summary>
    Private Shared Function IsClassifiedAs(ByVal entityName As String, ByVal model As Model) As Boolean

        Dim tableKey As String = String.Empty
        Dim classification As ClassificationBase = Nothing

        tableKey = Identities.GetEntityIdentityKey(entityName)
        classification = model.Cube.Classifications.Item(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey(StringResources.GetString(14212)))

        If String.IsNullOrEmpty(tableKey) Then Return False

        Dim table As Table = Nothing
        table = model.Tables.Item(tableKey)

        If table Is Nothing OrElse Not table.Classifications.Contains(classification.Key) Then Return False

        Return True

    End Function

#End Region

End Class
End Namespace
