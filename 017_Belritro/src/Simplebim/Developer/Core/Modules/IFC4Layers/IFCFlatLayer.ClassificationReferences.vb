' Imports classification associations from an IFC model's IfcRelAssociatesClassification table
' into classification systems and items, with one routine for the IFC2x3 entity classes and one
' for IFC4. Each routine walks the relation rows and resolves a classification system for each
' reference, caching systems by source row key and using -1 for references without a source. It
' then gets or adds an item for the reference and attaches the classified rows, where a type
' object contributes the rows of the objects it types instead of its own row. The IFC4 routine
' relies on a recursive helper that climbs chains of references to their root IfcClassification.
' The cache is local to each call, so a second call resolves and configures every system again.
Option Strict On
Option Explicit On

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Libraries.DC.Models.Classification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace simplebim.Developer.Core.Modules.IFC4Layers
    Partial Public NotInheritable Class IFCFlatLayer
        Implements ILayerModule
        Implements Progress.IWithProgressReporting
        Implements IWithModuleConfiguration

#Region "Classifications import"


        ''' <summary>
        ''' Predefined IfcClassificationReference import.
        ''' </summary>
        Private Sub GetOrImportPredefinedClassificationReferences(model As Model)
            ' All systems and items below are created or fetched through this single
            ' ClassificationSystems instance over the model.
            Dim classificationSystems As New ClassificationSystems(model)
            ' Maps an IfcClassification row key to the system built for it, so a source's name,
            ' edition and date are applied only the first time that source is met; key -1 holds
            ' the shared system for references without a source.
            Dim _predefinedImports As New Dictionary(Of Integer, ClassificationSystem)
            Dim predefinedTable As Table = Nothing

            ' A model without the relation table has nothing to import, and no system is created.
            If Not model.Tables.TryGetTable(Tables.IfcRelAssociatesClassification, predefinedTable) Then Exit Sub
            For Each row In predefinedTable.Rows
                Dim relAssociatesClassification = New IfcRelAssociatesClassification(row)

                Dim ifcObjects = relAssociatesClassification.RelatedObjects
                Dim classification = relAssociatesClassification.RelatingClassification

                ' Relations with no related objects or no relating classification are skipped, so
                ' they create no system and no item.
                If ifcObjects.Count > 0 AndAlso classification IsNot Nothing Then
                    ' Notations are skipped; only references are imported, and any other relating
                    ' classification type falls through with nothing done.
                    If TypeOf classification Is IfcClassificationNotation Then Continue For
                    If TypeOf classification Is IfcClassificationReference Then
                        Dim reference = CType(classification, IfcClassificationReference)

                        Dim ifcClassification = reference.ReferencedSource
                        Dim classificationSystem As ClassificationSystem = Nothing
                        If ifcClassification Is Nothing Then
                            ' Every source-less reference shares one unknown system, fetched once
                            ' and then served from the cache under -1.
                            If Not _predefinedImports.TryGetValue(-1, classificationSystem) Then
                                classificationSystem = classificationSystems.GetOrAddUnknownClassificationSystem
                                _predefinedImports.Add(-1, classificationSystem)
                            End If
                        Else
                            If Not _predefinedImports.TryGetValue(ifcClassification.Row.Key.Value, classificationSystem) Then
                                Dim classificationName = ifcClassification.Name
                                ' A blank or whitespace name falls back to
                                ' Strings.IfcClassification, so unnamed sources with different row
                                ' keys are all passed that same name.
                                If String.IsNullOrWhiteSpace(classificationName) Then classificationName = Strings.IfcClassification
                                classificationSystem = classificationSystems.GetOrAddClassificationSystem(classificationName)
                                ' These values are written onto whatever system
                                ' GetOrAddClassificationSystem returned, so one that already
                                ' existed has its source, edition and date replaced.
                                classificationSystem.Source = ifcClassification.Source
                                classificationSystem.Edition = ifcClassification.Edition
                                Dim ediionDate = ifcClassification.EditionDate
                                If ediionDate IsNot Nothing Then
                                    Dim year = ediionDate.YearComponent
                                    Dim month = ediionDate.MonthComponent
                                    Dim day = ediionDate.DayComponent
                                    ' The date is set only when year, month and day are all
                                    ' present and make a real date; an impossible combination such
                                    ' as month 13 leaves it unset. ToShortDateString uses the
                                    ' current culture, so the stored text depends on the machine.
                                    If year.HasValue AndAlso month.HasValue AndAlso day.HasValue AndAlso
                                        year.Value >= 1 AndAlso year.Value <= 9999 AndAlso month.Value >= 1 AndAlso month.Value <= 12 AndAlso
                                        day.Value >= 1 AndAlso day.Value <= Date.DaysInMonth(year.Value, month.Value) Then
                                        ' Month 2 with day 29 reaches here only in a leap year,
                                        ' because DaysInMonth then returns 29 rather than 28.
                                        Dim dt = New Date(year.Value, month.Value, day.Value)
                                        Dim d = dt.ToShortDateString
                                        classificationSystem.EditionDate = d
                                    End If
                                End If

                                ' The system is cached only after it has been configured, so later
                                ' references to the same source skip all the setup above.
                                _predefinedImports.Add(ifcClassification.Row.Key.Value, classificationSystem)

                            End If
                        End If

                        'only group level
                        Dim classificationItem = classificationSystems.GetOrAddClassificationItem(classificationSystem, reference.ItemReference, reference.Name)
                        ' If a later relation yields the same item, its Location is replaced with
                        ' that reference's Location.
                        classificationItem.Location = reference.Location

                        Dim classifiedObjects As New List(Of Row)
                        Dim typedIfcObjects As RowCollection = Nothing
                        Dim jumpColumn As ColumnBase
                        For Each ifcObject In ifcObjects
                            ' A type object is not classified itself; the rows reached through its
                            ' ObjectTypeOf column are classified instead. If that lookup fails,
                            ' the type contributes no rows.
                            If TypeOf ifcObject Is IfcTypeObject Then
                                jumpColumn = ifcObject.Row.Table.Columns(Attributes.ObjectTypeOf)
                                If ifcObject.Row.Helper.TryGetReferencedRows(jumpColumn, typedIfcObjects) Then
                                    For Each typedIfcObject In typedIfcObjects
                                        classifiedObjects.Add(typedIfcObject)
                                    Next
                                End If
                            Else
                                ' Any non-type object contributes its own row.
                                classifiedObjects.Add(ifcObject.Row)
                            End If
                        Next
                        ' The list holds only this relation's rows. They are added to the rows
                        ' that earlier relations gave the same item.
                        classificationItem.AddClassifiedRows(classifiedObjects)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Predefined IfcClassificationReference import.
        ''' </summary>
        Private Sub GetOrImportIfc4PredefinedClassificationReferences(model As Model)
            ' Same per-call cache as in the IFC2x3 routine: root classification row key to system,
            ' with -1 for references whose chain has no classification.
            Dim _predefinedImports As New Dictionary(Of Integer, ClassificationSystem)

            Dim classificationSystems As New ClassificationSystems(model)
            Dim assignTable As Table = Nothing
            If Not model.Tables.TryGetTable(Tables.IfcRelAssociatesClassification, assignTable) Then Exit Sub

            For Each row In assignTable.Rows
                Dim relAssociatesClassification = New Ifc4.IfcRelAssociatesClassification(row)

                Dim ifcObjects = relAssociatesClassification.RelatedObjects
                Dim classification = relAssociatesClassification.RelatingClassification

                If ifcObjects.Count > 0 AndAlso classification IsNot Nothing Then

                    ' Unlike the IFC2x3 routine, there is no notation check; any relating
                    ' classification that is not a reference is skipped.
                    If TypeOf classification Is Ifc4.IfcClassificationReference Then
                        Dim reference = CType(classification, Ifc4.IfcClassificationReference)

                        Dim ifcclassification As Ifc4.IfcClassification = Nothing
                        Dim classificationSystem As ClassificationSystem = Nothing

                        ' When no IfcClassification is found at the top of the reference chain,
                        ' the reference goes to the shared unknown system.
                        If Not TryGetReferencedClassification(reference, ifcclassification) Then
                            If Not _predefinedImports.TryGetValue(-1, classificationSystem) Then
                                classificationSystem = classificationSystems.GetOrAddUnknownClassificationSystem
                                _predefinedImports.Add(-1, classificationSystem)
                            End If
                        ElseIf Not _predefinedImports.TryGetValue(ifcclassification.Row.KeyValue, classificationSystem) Then
                            Dim classificationName = ifcclassification.Name
                            If String.IsNullOrWhiteSpace(classificationName) Then classificationName = Strings.IfcClassification
                            classificationSystem = classificationSystems.GetOrAddClassificationSystem(classificationName)
                            classificationSystem.Source = ifcclassification.Source
                            classificationSystem.Edition = ifcclassification.Edition
                            ' EditionDate is copied as given, without the component check and
                            ' culture formatting used in the IFC2x3 routine.
                            classificationSystem.EditionDate = ifcclassification.EditionDate
                            _predefinedImports.Add(ifcclassification.Row.KeyValue, classificationSystem)
                        End If

                        ' The item is keyed by Identification here, where the IFC2x3 routine uses
                        ' ItemReference.
                        Dim classificationItem = classificationSystems.GetOrAddClassificationItem(classificationSystem, reference.Identification, reference.Name)
                        classificationItem.Location = reference.Location

                        Dim classifiedObjects As New List(Of Row)
                        Dim typedIfcObjects As RowCollection = Nothing
                        Dim jumpColumn As ColumnBase
                        For Each ifcObject As Ifc4.IfcRoot In ifcObjects
                            If TypeOf ifcObject Is Ifc4.IfcTypeObject Then
                                ' The column identity combines ObjectTypeOf with
                                ' IfcRelDefinesByType, whereas the IFC2x3 routine looks up
                                ' ObjectTypeOf directly.
                                jumpColumn = ifcObject.Row.Table.Columns(Libraries.IFC4.Identities.GetJumpAttributeIdentityKey(Attributes.ObjectTypeOf, Entities.IfcRelDefinesByType))
                                If ifcObject.Row.Helper.TryGetReferencedRows(jumpColumn, typedIfcObjects) Then
                                    For Each typedIfcObject In typedIfcObjects
                                        classifiedObjects.Add(typedIfcObject)
                                    Next
                                End If
                            Else
                                classifiedObjects.Add(ifcObject.Row)
                            End If
                        Next
                        ' The list holds only this relation's rows, and it is handed over even
                        ' when it is empty.
                        classificationItem.AddClassifiedRows(classifiedObjects)
                    End If

                End If
            Next

        End Sub

        ''' <summary>
        ''' Follows ReferencedSource upward and sets x to the first IfcClassification found. A
        ''' reference parent recurses one level up, and any other parent type returns False with x
        ''' unchanged. For example, a chain of reference A, then reference B, then classification C
        ''' yields C. The While never loops a second time, because every branch returns.
        ''' </summary>
        Private Function TryGetReferencedClassification(o As Ifc4.IfcClassificationReference, ByRef x As Ifc4.IfcClassification) As Boolean
            Dim parent = o.ReferencedSource
            While parent IsNot Nothing
                If TypeOf parent Is Ifc4.IfcClassification Then
                    x = DirectCast(parent, Ifc4.IfcClassification)
                    Return True
                ElseIf TypeOf parent Is Ifc4.IfcClassificationReference Then
                    Return TryGetReferencedClassification(DirectCast(parent, Ifc4.IfcClassificationReference), x)
                Else
                    Return False
                End If
            End While
            ' This is reached only when the reference has no ReferencedSource at all.
            Return False
        End Function

#End Region

    End Class
End Namespace
