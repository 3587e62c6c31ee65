' Turns grouped property values and per-row 3D colors into IFC instances through the IfcEngine
' SDAI calls, all created in the shared _modelHandle and stamped with _ownerHandle. TryExportValue
' reads a property's name and unit from its definition's metadata and hands the work to
' WriteValue. WriteRowsPropertySet and WriteReferenceSet build the same pair of linked instances:
' one named instance whose EnumerationValues list holds value instances created beforehand, and
' one whose PropertyDefinitions list holds the exported instances of the given rows.
' WriteColorStyles groups in-scope rows by color, calls TryCreateColorStyle once per distinct
' color, and then writes one reference set per color. Rows are linked only when _instanceIds
' already maps their key to an instance, so these methods must run after the rows have been
' exported.
Imports BaseSystem = Belritro.simplebim.Developer.Core.DataCube.DataModel.Model
Imports BaseIdentity = Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase
Imports BaseRow = Belritro.simplebim.Developer.Core.DataCube.DataModel.Row
Imports BaseRowView = Belritro.simplebim.Developer.Core.DataCube.DataModelView.RowView
Imports BaseTableView = Belritro.simplebim.Developer.Core.DataCube.DataModelView.TableView
Imports BaseReference = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue
Imports CoreApplication = Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports System.Drawing

Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports RowGroupModel
Imports ValueGroups
Imports CellSorting

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

    ''' <summary>
    ''' Returns False and writes nothing unless the definition's identity metadata holds both a
    ''' "PropertyName" and a "PropertyUnit" entry. Otherwise the result and the ByRef handle are
    ''' passed straight through from WriteValue, along with the definition's aggregation type, data
    ''' type, unit type and its unit resolved against _model.
    ''' </summary>
    Friend Function TryExportValue(ByVal header As RowGroupKey, ByRef propertySingleValueInstance As Long) As Boolean

        Dim propertyUnit As String = String.Empty
        Dim propertyName As String = String.Empty
        Dim semId As BaseIdentity = Nothing
        Dim isOk As Boolean = False
        semId = header.RowGroup.Definition.Identity
        ' AndAlso skips the unit lookup when the name is missing, so both keys are required.
        If semId.Metadata.TryGetValue("PropertyName", propertyName) AndAlso semId.Metadata.TryGetValue("PropertyUnit", propertyUnit) Then
            isOk = True
        End If
        If isOk Then
            Return WriteValue(propertyName, semId, header.RowGroup.Definition.AggregationType, header.RowGroup.Definition.DataType, propertyUnit, header.RowGroup.Value, header.RowGroup.Definition.UnitType, header.RowGroup.Definition.Unit(_model), propertySingleValueInstance)
        End If

        Return False
    End Function

    ''' <summary>
    ''' header.Items are keys into propertySingleValueInstancies, so the value instances must be
    ''' created before this call. Keys with no entry are left out of the enumeration and only raise
    ''' a warning. Rows whose key has no entry in _instanceIds are skipped without a warning.
    ''' </summary>
    Friend Sub WriteRowsPropertySet(ByVal header As ValueGroup, _
                                     ByVal rows As List(Of BaseReference), _
                                     ByVal propertySingleValueInstancies As ChainedBigDictionary(Of CellSortKey, Long))

        Dim listOfValuesInstanceRef As Long
        Dim rowInstancy As Long
        Dim listOfValuesInstance As Long
        Dim singleValueInstancy As Long
        Dim val As CellSortKey


        ' The first instance links to the rows. The second carries the header's name and the value
        ' list. They are joined through EnumerationReference only at the end, after both
        ' aggregates are filled.
        singleValueInstancy = IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IfcPropertyEnumeratedValue")
        AssignGlobalId(singleValueInstancy)
        listOfValuesInstance = IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IfcPropertyEnumeratedValue")
        AssignGlobalId(listOfValuesInstance)
        PutStringAttribute(listOfValuesInstance, "Name", header.Name)
        IfcEngine.sdaiPutAttrBN(listOfValuesInstance, "OwnerHistory", IfcEngine.sdaiINSTANCE, _ownerHandle)

        ' sdaiCreateAggrBN returns an aggregate handle, and sdaiAppend adds to it in iteration
        ' order, so the enumeration follows the order of header.Items.
        listOfValuesInstanceRef = IfcEngine.sdaiCreateAggrBN(listOfValuesInstance, "EnumerationValues")

        For Each val In header.Items
            If propertySingleValueInstancies.ContainsKey(val) Then
                IfcEngine.sdaiAppend(listOfValuesInstanceRef, IfcEngine.sdaiINSTANCE, propertySingleValueInstancies(val))
            Else
                CoreApplication.ReportWarning("ReferenceValue not found in collection")
            End If
        Next

        IfcEngine.sdaiPutAttrBN(singleValueInstancy, "OwnerHistory", IfcEngine.sdaiINSTANCE, _ownerHandle)

        ' Rows are appended in the order of the rows list.
        rowInstancy = IfcEngine.sdaiCreateAggrBN(singleValueInstancy, "PropertyDefinitions")


        For Each rowRef As BaseReference In rows
            If _instanceIds.ContainsKey(rowRef.RowKey.Value) Then
                IfcEngine.sdaiAppend(rowInstancy, IfcEngine.sdaiINSTANCE, _instanceIds(rowRef.RowKey.Value))
            End If
        Next
        IfcEngine.sdaiPutAttrBN(singleValueInstancy, "EnumerationReference", IfcEngine.sdaiINSTANCE, listOfValuesInstance)
    End Sub

    ''' <summary>
    ''' Each row is credited to a target. If the row resolves a "ReferenceObject" row that has an
    ''' exported instance, the referenced row is the target. If not, the row itself is the target
    ''' when it is exported; otherwise the row is skipped. For example, if row A references B and
    ''' only A is in _instanceIds, A's own reference is grouped.
    ''' </summary>
    Friend Sub WriteColorStyles(ByVal tableView As BaseTableView)

        Dim isRef As Boolean
        Dim modelRow As BaseRow = Nothing
        ' colorRows collects the target rows for each distinct color. colorStyles holds the three
        ' handles from TryCreateColorStyle for that color.
        Dim colorRows As Dictionary(Of Color, List(Of BaseReference)) = New Dictionary(Of Color, List(Of BaseReference))
        Dim colorStyles As Dictionary(Of Color, List(Of Long)) = New Dictionary(Of Color, List(Of Long))
        Dim singleModelColor As Color
        Dim row As BaseRowView
        Dim singleValues As List(Of BaseReference)


        For Each row In tableView.InScopeRows
            If row.ModelRow.Helper.TryGetReferencedRow("ReferenceObject", modelRow) Then
                If _instanceIds.ContainsKey(modelRow.KeyValue) Then
                    isRef = True
                ElseIf _instanceIds.ContainsKey(row.KeyValue) Then
                    isRef = False
                Else
                    Continue For
                End If
            Else
                If _instanceIds.ContainsKey(row.KeyValue) Then
                    isRef = False
                Else
                    Continue For
                End If
            End If

            ' This resets the out value before TryGetAppearance3DColor tries to fill it for this
            ' row.
            singleModelColor = Nothing
            ' Rows without reference geometry, or whose geometry has no actors, get no color
            ' style.
            If Not row.HasReferenceGeometry Then Continue For

            If row.ModelRow.ReferenceGeometry.ActorCount > 0 Then
                If row.TryGetAppearance3DColor(singleModelColor) Then
                    ' For a color that already has a style, only the row is added. This reuses the
                    ' same three style instances, so each color is written once.
                    If colorStyles.ContainsKey(singleModelColor) Then
                        If isRef Then
                            colorRows(singleModelColor).Add(modelRow.Reference)
                        Else
                            colorRows(singleModelColor).Add(row.Reference)
                        End If
                        Continue For
                    End If
                    Dim styleInstances As New List(Of Long)

                    ' Reached only the first time a color is seen. On failure a warning is raised,
                    ' but the row is still recorded in colorRows.
                    If TryCreateColorStyle(singleModelColor, styleInstances) Then
                        colorStyles.Add(singleModelColor, styleInstances)
                    Else
                        CoreApplication.ReportWarning("HandleSingle returns Nothing")
                    End If

                    singleValues = New List(Of BaseReference)
                    If isRef Then
                        singleValues.Add(modelRow.Reference)
                    Else
                        singleValues.Add(row.Reference)
                    End If
                    colorRows.Add(singleModelColor, singleValues)
                End If
            End If
        Next

        ' Each distinct color becomes one reference set, pairing its rows with its style handles.
        For Each keyColor As Color In colorRows.Keys
            WriteReferenceSet(colorRows(keyColor), colorStyles(keyColor))
        Next

    End Sub

    ''' <summary>
    ''' Builds the same linked pair as WriteRowsPropertySet, but the value list is always named
    ''' "Parent". The given handles are appended as they are, with no lookup, in list order.
    ''' </summary>
    Friend Sub WriteReferenceSet(ByVal rows As List(Of BaseReference), ByVal propertySingleValueInstancies As List(Of Long))

        Dim listOfValuesInstanceRef As Long
        Dim rowInstancy As Long
        Dim listOfValuesInstance As Long
        Dim singleValueInstancy As Long
        Dim val As Long
        Dim objRef As BaseReference


        singleValueInstancy = IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IfcPropertyEnumeratedValue")
        AssignGlobalId(singleValueInstancy)
        listOfValuesInstance = IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IfcPropertyEnumeratedValue")
        AssignGlobalId(listOfValuesInstance)
        PutStringAttribute(listOfValuesInstance, "Name", "Parent")
        IfcEngine.sdaiPutAttrBN(listOfValuesInstance, "OwnerHistory", IfcEngine.sdaiINSTANCE, _ownerHandle)

        listOfValuesInstanceRef = IfcEngine.sdaiCreateAggrBN(listOfValuesInstance, "EnumerationValues")
        For Each val In propertySingleValueInstancies
            IfcEngine.sdaiAppend(listOfValuesInstanceRef, IfcEngine.sdaiINSTANCE, val)
        Next

        IfcEngine.sdaiPutAttrBN(singleValueInstancy, "OwnerHistory", IfcEngine.sdaiINSTANCE, _ownerHandle)

        rowInstancy = IfcEngine.sdaiCreateAggrBN(singleValueInstancy, "PropertyDefinitions")
        For Each objRef In rows
            If _instanceIds.ContainsKey(objRef.RowKey.Value) Then
                IfcEngine.sdaiAppend(rowInstancy, IfcEngine.sdaiINSTANCE, _instanceIds(objRef.RowKey.Value))
            End If
        Next

        IfcEngine.sdaiPutAttrBN(singleValueInstancy, "EnumerationReference", IfcEngine.sdaiINSTANCE, listOfValuesInstance)
    End Sub

    ''' <summary>
    ''' Creates three IFCPROPERTYSINGLEVALUE instances named PropertyRed, PropertyGreen and
    ''' PropertyBlue. Each NominalValue is an integer ADB holding one 0–255 channel. For example,
    ''' Color.FromArgb(255, 128, 0) yields 255, 128 and 0; alpha is never written. On success the
    ''' handles are appended to the caller's list in red, green, blue order.
    ''' </summary>
    Friend Function TryCreateColorStyle(ByVal styleColor As Color, ByRef singleValues As List(Of Long)) As Boolean

        Dim sdaiSummary As Long
        Dim valueAttribute As String
        Dim blueInstance As Long
        Dim greenInstance As Long
        Dim redInstance As Long
        Dim sdaiRDB As String

        valueAttribute = "NominalValue"
        redInstance = IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IFCPROPERTYSINGLEVALUE")
        greenInstance = IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IFCPROPERTYSINGLEVALUE")
        blueInstance = IfcEngine.sdaiCreateInstanceBN(_modelHandle, "IFCPROPERTYSINGLEVALUE")
        PutStringAttribute(redInstance, "Name", "PropertyRed")
        PutStringAttribute(greenInstance, "Name", "PropertyGreen")
        PutStringAttribute(blueInstance, "Name", "PropertyBlue")

        ' The channels are copied into Long locals, and their addresses are what sdaiCreateADB
        ' receives.
        Dim r As Long = 0
        Dim b As Long = 0
        Dim g As Long = 0
        r = styleColor.R
        g = styleColor.G
        b = styleColor.B

        ' The same type path is applied to all three ADBs through sdaiPutADBTypePath.
        sdaiRDB = "IFC2X3.SINGLE"
        sdaiSummary = IfcEngine.sdaiCreateADB(IfcEngine.sdaiINTEGER, GetPinnedAddress(r))
        IfcEngine.sdaiPutADBTypePath(sdaiSummary, 1, GetPackedAddress(sdaiRDB))
        IfcEngine.sdaiPutAttrBN(redInstance, valueAttribute, IfcEngine.sdaiADB, sdaiSummary)

        sdaiSummary = IfcEngine.sdaiCreateADB(IfcEngine.sdaiINTEGER, GetPinnedAddress(g))
        IfcEngine.sdaiPutADBTypePath(sdaiSummary, 1, GetPackedAddress(sdaiRDB))
        IfcEngine.sdaiPutAttrBN(greenInstance, valueAttribute, IfcEngine.sdaiADB, sdaiSummary)

        sdaiSummary = IfcEngine.sdaiCreateADB(IfcEngine.sdaiINTEGER, GetPinnedAddress(b))
        IfcEngine.sdaiPutADBTypePath(sdaiSummary, 1, GetPackedAddress(sdaiRDB))
        IfcEngine.sdaiPutAttrBN(blueInstance, valueAttribute, IfcEngine.sdaiADB, sdaiSummary)

        ' Only the instance handles are checked for zero. On False nothing is appended to the
        ' list, but any instances already created stay in the model.
        If redInstance <> 0 AndAlso greenInstance <> 0 AndAlso blueInstance <> 0 Then
            singleValues.Add(redInstance)
            singleValues.Add(greenInstance)
            singleValues.Add(blueInstance)
            Return True
        End If

        Return False
    End Function

End Class
End Namespace
