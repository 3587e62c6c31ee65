' Builds the classification and layer parts of the export by creating engine instances with the
' IfcE sdai calls and linking them to handles that _instanceIds already holds for exported rows,
' so that map must be filled first. AssignRowInstances writes _ownerHandle onto every relation it
' creates, so that field needs a valid handle beforehand; CreateOwnerHistoryInstances builds such
' a handle. GroupRowsByLayer drives the layer path: it gathers row references per layer name and
' creates one layer instance per name through TryCreateLayer. AppendLayerItems then fills each
' layer's item list, using TryFindNamedRow to choose which row's instance is listed. All entity
' and attribute names come from StringLookup.StringTable.
#Region "Imports"

Imports DCM = Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports DCMV = Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports DCQ = Belritro.simplebim.Developer.Core.DataCube.Query
Imports DCC = Belritro.simplebim.Developer.Core.DataCube.Collections
Imports DCID = Belritro.simplebim.Developer.Core.DataCube.Identification
Imports IfcE = Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dedravarex
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports ReferenceGroups

#End Region ' Imports


Namespace IfcExport

    Partial Friend NotInheritable Class IfcExporter

#Region "Type 'Classifications'"

        ''' <summary>
        ''' Creates one group instance in _modelHandle for a ReferenceGroup and returns its handle
        ''' through the ByRef argument, with success judged only by that handle being non-zero.
        ''' </summary>
        Friend Function TryCreateInstance(ByVal nomenclatureType As ReferenceGroup, ByRef nomenclatureInstancy As Int64) As Boolean

            'Instance.
            nomenclatureInstancy = IfcE.sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(23116))

            ' An empty or Nothing group name leaves the name attribute unset rather than writing
            ' an empty string.
            If Not String.IsNullOrEmpty(nomenclatureType.GroupName) Then
                PutStringAttribute(nomenclatureInstancy, StringLookup.StringTable.GetString(23142), nomenclatureType.GroupName)
            End If

            ' A zero handle means the engine created nothing, so the caller gets False along with
            ' a ByRef value of 0.
            If nomenclatureInstancy = 0 Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Creates one relation instance that lists the exported instances of the given rows and
        ''' then points it at the group instance recorded for this ReferenceGroup in
        ''' classificationInstancies.
        ''' </summary>
        Friend Sub AssignRowInstances(ByVal nomenclature As ReferenceGroup, ByVal rows As List(Of DCM.CellValues.ReferenceValue), ByVal classificationInstancies As Dictionary(Of ReferenceGroup, Int64))

            Dim nomenclatureInstancy As Int64
            Dim classificationInstancy As Int64

            'Instance.
            classificationInstancy = IfcE.sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(23154))

            'Identification.
            AssignGlobalId(classificationInstancy)

            ' The owner-history handle in _ownerHandle is written as-is, so it must already exist
            ' in the same model.
            IfcE.sdaiPutAttrBN(classificationInstancy, StringLookup.StringTable.GetString(23206), sdaiINSTANCE, _ownerHandle)
            ' The variable named nomenclatureInstancy holds the new aggregate on the relation
            ' here, not a group instance.
            nomenclatureInstancy = IfcE.sdaiCreateAggrBN(classificationInstancy, StringLookup.StringTable.GetString(23234))

            For Each reference In rows

                ' Rows without an exported instance are skipped, so three rows of which one was
                ' never exported yield a two-item list, and an empty list yields an empty
                ' aggregate.
                If _instanceIds.ContainsKey(reference.RowKey.Value) Then

                    IfcE.sdaiAppend(nomenclatureInstancy, sdaiINSTANCE, _instanceIds(reference.RowKey.Value))

                End If

            Next

            ' When the group has no recorded instance, only a warning is raised and the relation
            ' stays in the model without that link.
            If classificationInstancies.ContainsKey(nomenclature) Then

                IfcE.sdaiPutAttrBN(classificationInstancy, StringLookup.StringTable.GetString(23266), sdaiINSTANCE, classificationInstancies(nomenclature))

            Else
                Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(23302))
            End If

        End Sub

#End Region ' Type 'Classifications' 

#Region "Owner history"

        ''' <summary>
        ''' Builds the owner-history graph in the model passed as an argument and returns the root
        ''' handle; every other new instance is reachable only through its attributes.
        ''' </summary>
        Friend Function CreateOwnerHistoryInstances(ByVal modelHandle As Int64) As Int64

            ' TotalSeconds is a Double and CInt rounds it to the nearest whole number, with halves
            ' going to even, so 90.5 seconds after 1970-01-01 UTC becomes 90.
            Dim publicationSeconds As Int64 = CInt((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds)

            'Instances.
            Dim ownerHistory As Int64 = IfcE.sdaiCreateInstanceBN(modelHandle, StringLookup.StringTable.GetString(23400))
            Dim owningUser As Int64 = IfcE.sdaiCreateInstanceBN(modelHandle, StringLookup.StringTable.GetString(23434))
            Dim owningApplication As Int64 = IfcE.sdaiCreateInstanceBN(modelHandle, StringLookup.StringTable.GetString(23486))
            Dim person As Int64 = IfcE.sdaiCreateInstanceBN(modelHandle, StringLookup.StringTable.GetString(23518))
            Dim organization As Int64 = IfcE.sdaiCreateInstanceBN(modelHandle, StringLookup.StringTable.GetString(23540))
            Dim developer As Int64 = IfcE.sdaiCreateInstanceBN(modelHandle, StringLookup.StringTable.GetString(23574))

            ' The root links to owningUser and owningApplication, and those two are filled in
            ' further down.
            IfcE.sdaiPutAttrBN(ownerHistory, StringLookup.StringTable.GetString(23608), sdaiINSTANCE, owningUser)
            IfcE.sdaiPutAttrBN(ownerHistory, StringLookup.StringTable.GetString(23632), sdaiINSTANCE, owningApplication)

            ' The enum value and the timestamp are handed to the engine through GetPackedAddress
            ' and GetPinnedAddress rather than passed directly.
            IfcE.sdaiPutAttrBN(ownerHistory, StringLookup.StringTable.GetString(23670), sdaiENUM, GetPackedAddress(StringLookup.StringTable.GetString(23698)))
            IfcE.sdaiPutAttrBN(ownerHistory, StringLookup.StringTable.GetString(23712), sdaiINTEGER, GetPinnedAddress(publicationSeconds))

            ' The attribute set on person depends on _ifcVersion, and any other version leaves
            ' person with no attribute written.
            If _ifcVersion = IfcVersion.Ifc4 Then

                PutStringAttribute(person, StringLookup.StringTable.GetString(23740), String.Empty)

            ElseIf _ifcVersion = IfcVersion.Ifc4x3 Then

                PutStringAttribute(person, StringLookup.StringTable.GetString(23748), String.Empty)

            End If

            ' owningUser ties together the person and organization instances created above.
            IfcE.sdaiPutAttrBN(owningUser, StringLookup.StringTable.GetString(23780), sdaiINSTANCE, person)
            IfcE.sdaiPutAttrBN(owningUser, StringLookup.StringTable.GetString(23802), sdaiINSTANCE, organization)

            PutStringAttribute(organization, StringLookup.StringTable.GetString(23836), StringLookup.StringTable.GetString(23848))

            ' owningApplication links to developer, and then both get their text attributes from
            ' the string table.
            IfcE.sdaiPutAttrBN(owningApplication, StringLookup.StringTable.GetString(23870), sdaiINSTANCE, developer)

            PutStringAttribute(owningApplication, StringLookup.StringTable.GetString(23914), StringLookup.StringTable.GetString(23932))
            PutStringAttribute(owningApplication, StringLookup.StringTable.GetString(23958), StringLookup.StringTable.GetString(24000))
            PutStringAttribute(owningApplication, StringLookup.StringTable.GetString(24026), StringLookup.StringTable.GetString(24072))
            PutStringAttribute(developer, StringLookup.StringTable.GetString(24098), StringLookup.StringTable.GetString(24110))

            Return ownerHistory

        End Function

#End Region ' Owner history

#Region "Type 'Layers'"

        ''' <summary>
        ''' Collects exported rows by the layer name read from the column of a semantic identity,
        ''' creates one layer instance per distinct layerAssignment, and fills each layer's item
        ''' list.
        ''' </summary>
        Friend Sub GroupRowsByLayer()

            Dim useReferencedRow As Boolean
            Dim referencedRow As DCM.Row = Nothing
            Dim rowView As DCMV.RowView
            Dim layer As layerAssignment
            Dim layerInstance As Int64
            Dim identity As DCID.SemanticIdentity = Nothing
            Dim column As DCM.ColumnBase = Nothing

            identity = DirectCast(_model.Cube.Identities(StringLookup.StringTable.GetString(24134)), DCID.SemanticIdentity)

            Dim layerRows As New Dictionary(Of layerAssignment, List(Of DCM.CellValues.ReferenceValue))
            Dim layerInstances As New Dictionary(Of layerAssignment, Int64)

            ' Without this identity no table can supply layer names, so the method warns and
            ' creates nothing.
            If identity Is Nothing Then
                Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(24182))
                Return
            End If

            For Each tableView As DCMV.TableView In _modelView.InScopeTables

                ' Tables lacking the identity column are passed over, as are those whose column is
                ' out of scope or fails HasColumnClassification.
                column = tableView.ModelTable.Columns(identity.Key)

                If column IsNot Nothing Then

                    If tableView.InScopeColumns(column.Key) Is Nothing Then Continue For
                    If Not HasColumnClassification(tableView.InScopeColumns(column.Key)) Then Continue For

                    For Each rowView In tableView.InScopeRows

                        ' When the row references another row, that referenced row stands in for
                        ' it and must itself have an exported instance. Otherwise the row's own
                        ' key must be in _instanceIds.
                        If rowView.ModelRow.Helper.TryGetReferencedRow(StringLookup.StringTable.GetString(24370), referencedRow) Then
                            If Not _instanceIds.ContainsKey(referencedRow.KeyValue) Then Continue For
                            useReferencedRow = True
                        Else
                            If Not _instanceIds.ContainsKey(rowView.KeyValue) Then Continue For
                            useReferencedRow = False
                        End If

                        Dim layerName As String = String.Empty
                        ' Rows whose layer name cannot be read as a string add nothing.
                        If Not rowView.ModelRow.Helper.TryGetString(column, layerName) Then Continue For

                        layer = New layerAssignment(layerName)

                        ' If creation fails, the layer is not stored, so a later row with the same
                        ' name tries again.
                        If Not layerInstances.ContainsKey(layer) Then
                            If TryCreateLayer(layer, layerInstance) Then
                                layerInstances.Add(layer, layerInstance)
                            Else
                                Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(24402))
                            End If
                        End If

                        ' References are still collected for a layer whose creation failed, but
                        ' the loop below never uses them.
                        If Not layerRows.ContainsKey(layer) Then
                            Dim references As New List(Of DCM.CellValues.ReferenceValue)
                            If useReferencedRow Then
                                references.Add(referencedRow.Reference)
                            Else
                                references.Add(rowView.Reference)
                            End If
                            layerRows.Add(layer, references)
                        ElseIf useReferencedRow Then
                            layerRows(layer).Add(referencedRow.Reference)
                        Else
                            layerRows(layer).Add(rowView.Reference)
                        End If

                    Next

                End If

            Next

            ' Every key in layerInstances was also added to layerRows in the same pass, so this
            ' lookup always finds a list.
            For Each layerKey As layerAssignment In layerInstances.Keys
                AppendLayerItems(layerKey, layerRows(layerKey), layerInstances)
            Next

        End Sub

        ''' <summary>
        ''' Mirrors TryCreateInstance for layers: it creates the instance, sets the name only when
        ''' it is non-empty, and reports success only for a non-zero handle.
        ''' </summary>
        Friend Function TryCreateLayer(ByVal nomenclature As layerAssignment, ByRef layerAssignmentInstancy As Int64) As Boolean

            'Instance.
            layerAssignmentInstancy = IfcE.sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(24488))

            If Not String.IsNullOrEmpty(nomenclature.LayerName()) Then
                PutStringAttribute(layerAssignmentInstancy, StringLookup.StringTable.GetString(24552), nomenclature.LayerName())
            End If

            If layerAssignmentInstancy = 0 Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Creates the item aggregate on the layer's instance and appends one instance per
        ''' reference that passes the checks below.
        ''' </summary>
        Friend Sub AppendLayerItems(ByVal nomenclature As layerAssignment, ByVal rows As List(Of DCM.CellValues.ReferenceValue), ByVal Instancies As Dictionary(Of layerAssignment, Int64))

            Dim nomenclatureInstancy As Int64

            Dim tableRow As DCM.Row = Nothing

            ' The indexer throws when the layer is missing from Instancies, and GroupRowsByLayer
            ' passes only keys taken from that dictionary.
            nomenclatureInstancy = IfcE.sdaiCreateAggrBN(Instancies(nomenclature), StringLookup.StringTable.GetString(24564))

            For Each reference In rows

                ' Both the reference's own key and the row found by TryFindNamedRow must be
                ' exported, and the appended handle belongs to the found row, not to the
                ' reference.
                If _instanceIds.ContainsKey(reference.RowKey.Value) AndAlso TryFindNamedRow(reference, tableRow) AndAlso _instanceIds.ContainsKey(tableRow.KeyValue) Then

                    IfcE.sdaiAppend(nomenclatureInstancy, sdaiINSTANCE, _instanceIds(tableRow.KeyValue))

                End If

            Next

        End Sub

        ''' <summary>
        ''' Resolves the reference to its table row, follows one reference and then a set of
        ''' referenced rows, and returns the first candidate whose text field matches the expected
        ''' value.
        ''' </summary>
        Friend Function TryFindNamedRow(ByVal reference As DCM.CellValues.ReferenceValue, ByRef nomenclatureInstancy As DCM.Row) As Boolean

            Dim tableRow As DCM.Row = Nothing
            Dim layerAssignmentRow As DCM.Row = Nothing
            Dim nomenclatureSet As DCQ.RowCollection = Nothing
            Dim nomenclatureType As String = String.Empty

            If Not _model.Helper.TryGetTableRow(reference, tableRow) Then Return False

            ' A missing link at either step ends the search with False and leaves the ByRef
            ' argument unchanged.
            If Not tableRow.Helper.TryGetReferencedRow(StringLookup.StringTable.GetString(24594), layerAssignmentRow) OrElse Not layerAssignmentRow.Helper.TryGetReferencedRows(StringLookup.StringTable.GetString(24658), nomenclatureSet) Then Return False

            For Each candidateRow As DCM.Row In nomenclatureSet

                ' The match ignores case under ordinal rules, and the first matching candidate
                ' wins even when others also match.
                If candidateRow.Helper.TryGetString(StringLookup.StringTable.GetString(24752), nomenclatureType) AndAlso nomenclatureType.Equals(StringLookup.StringTable.GetString(24850), StringComparison.OrdinalIgnoreCase) Then

                    nomenclatureInstancy = candidateRow
                    Return True

                End If

            Next

            ' No candidate matched, so the ByRef argument keeps the value the caller passed in.
            Return False

        End Function

#End Region ' Type 'Layers' 

    End Class

End Namespace
