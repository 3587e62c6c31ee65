' Turns IFC classification relationships in a DC model into classification systems and items, with
' one routine for IFC2x3 data and one for IFC4 data, and attaches the affected rows to each item.
' Each routine reads every IfcRelAssociatesClassification row and resolves its reference to a
' source classification. It keeps a per-call dictionary, keyed by the classification's row key, so
' each source is converted once; key -1 holds the shared unknown system. Type objects are not
' classified directly; instead, the rows reached through their
' RepresentationMaps->MappedRepresentation jump column receive the item. A last routine trims
' prefixed text in one identity column of one table.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Internal
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Models.Classification
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Imports Belritro.Simplebim.Developer.Core.Math.Units
Imports Belritro.Simplebim.Developer.Core.Progress

Imports Ifc2x3 = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Ifc4 = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Imports Classifications = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Classifications

Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC.Identities

#End Region

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

  Partial Public NotInheritable Class IFCFlatLayer

#Region "IFC classifications"

    ''' <summary>
    ''' Converts the classifications of IfcTypeObjects to IfcObjects.
    ''' </summary>
    ''' <param name="model">The DC model.</param>
    Private Sub ConvertIfc2X3TypeObjectsClassificationsToIfcObjects(ByVal model As DataModel.Model)

      ' Filled by TryGetTable below and stays Nothing when the relationship table is absent.
      Dim table As DataModel.Table = Nothing

      Dim classificationSystems As New Libraries.DC.Models.Classification.ClassificationSystems(model)
      ' Maps an IfcClassification row key to its converted system, so source, edition and date are
      ' read only the first time a classification is met.
      Dim lookup As New Dictionary(Of Integer, Libraries.DC.Models.Classification.ClassificationSystem)

      ' A model without any classification relationship table has nothing to convert, so the
      ' routine ends quietly.
      If Not model.Tables.TryGetTable($"{GetType(Ifc2x3.IfcRelAssociatesClassification).Name}", table) Then Return

      For Each classificationRow As DataModel.Row In table.Rows
        Dim classification As New Ifc2x3.IfcRelAssociatesClassification(classificationRow)
        Dim relatedObjects = classification.RelatedObjects
        Dim ifcClassificationSelect = classification.RelatingClassification

        ' Only relationships that have at least one related object and point at a classification
        ' reference are converted; notations, empty relationships and missing selects are passed
        ' over.
        If relatedObjects.Count > 0 AndAlso ifcClassificationSelect IsNot Nothing AndAlso Not TypeOf ifcClassificationSelect Is Ifc2x3.IfcClassificationNotation AndAlso
           TypeOf ifcClassificationSelect Is Ifc2x3.IfcClassificationReference Then
          Dim classificationReference As Ifc2x3.IfcClassificationReference = CType(ifcClassificationSelect, Ifc2x3.IfcClassificationReference)
          Dim ifcClassification As Ifc2x3.IfcClassification = classificationReference.ReferencedSource
          Dim dcClassificationSystem As Libraries.DC.Models.Classification.ClassificationSystem = Nothing

          ' A reference without a source falls into the shared unknown system, which is created at
          ' most once per call and cached under key -1.
          If ifcClassification Is Nothing Then
            If Not lookup.TryGetValue(-1, dcClassificationSystem) Then
              dcClassificationSystem = classificationSystems.GetOrAddUnknownClassificationSystem
              lookup.Add(-1, dcClassificationSystem)
            End If
          Else
            If lookup.TryGetValue(ifcClassification.Row.KeyValue, dcClassificationSystem) = False Then

              Dim nameOfClassification As String = ifcClassification.Name
              Dim editionDate As Ifc2x3.IfcCalendarDate

              ' Every unnamed classification is requested under this same placeholder name.
              If String.IsNullOrWhiteSpace(nameOfClassification) Then nameOfClassification = "No name of classification defined"

              dcClassificationSystem = classificationSystems.GetOrAddClassificationSystem(nameOfClassification)
              dcClassificationSystem.Source = ifcClassification.Source
              dcClassificationSystem.Edition = ifcClassification.Edition
              editionDate = ifcClassification.EditionDate

              ' The edition date is set only when year, month and day are all present, so a
              ' partial date leaves it unset. An invalid combination such as month 13 also
              ' leaves it unset.
              If editionDate IsNot Nothing AndAlso
                editionDate.YearComponent.HasValue AndAlso
                editionDate.MonthComponent.HasValue AndAlso
                editionDate.DayComponent.HasValue AndAlso
                editionDate.YearComponent.Value >= 1 AndAlso editionDate.YearComponent.Value <= 9999 AndAlso
                editionDate.MonthComponent.Value >= 1 AndAlso editionDate.MonthComponent.Value <= 12 AndAlso
                editionDate.DayComponent.Value >= 1 AndAlso
                editionDate.DayComponent.Value <= DateTime.DaysInMonth(editionDate.YearComponent.Value, editionDate.MonthComponent.Value) Then
                ' ToShortDateString formats with the current culture, so the stored text depends
                ' on the machine's regional settings.
                Dim editionDateTime As New DateTime(editionDate.YearComponent.Value, editionDate.MonthComponent.Value, editionDate.DayComponent.Value)
                dcClassificationSystem.EditionDate = editionDateTime.ToShortDateString()
              End If

              ' Cached only after its properties are set, so later references to the same
              ' classification reuse it unchanged.
              lookup.Add(ifcClassification.Row.KeyValue, dcClassificationSystem)
            End If
          End If

          ' The item is identified by the reference's ItemReference and Name within the resolved
          ' system; Location is written again each time a relationship reaches it.
          Dim dcClassificationItem As Libraries.DC.Models.Classification.ClassificationItem = classificationSystems.GetOrAddClassificationItem(dcClassificationSystem, classificationReference.ItemReference, classificationReference.Name)

          dcClassificationItem.Location = classificationReference.Location

          Dim classifiedRows As New List(Of DataModel.Row)
          ' Reused for every type object; TryGetReferencedRows refills it on each call.
          Dim referencedRows As RowCollection = Nothing

          ' Type objects pass their classification on to the rows behind their mapped
          ' representations; any other object contributes its own row.
          For Each ifcRoot As Ifc2x3.IfcRoot In relatedObjects
            If TypeOf ifcRoot Is Ifc2x3.IfcTypeObject Then
              ' The column is looked up by its literal jump name; a table without such a column
              ' returns Nothing, which the check below handles.
              Dim columnIfcTypeObjects As ColumnBase = ifcRoot.Row.Table.Columns($"{NameOf(Ifc2x3.IfcTypeProduct.RepresentationMaps)}->{NameOf(Ifc2x3.IfcRepresentationMap.MappedRepresentation)}")

              If columnIfcTypeObjects IsNot Nothing AndAlso ifcRoot.Row.Helper.TryGetReferencedRows(columnIfcTypeObjects, referencedRows) Then
                For Each row As DataModel.Row In referencedRows
                  classifiedRows.Add(row)
                Next
              Else
                ' we do not find referenced object, do nothing probably it is not traversable, we do not have column or something is invalid
              End If
            Else
              ' Non-type objects are model row wrappers, so their underlying row is classified
              ' directly.
              classifiedRows.Add(CType(ifcRoot, ModelRowWrapperBase).Row)
            End If
          Next

          ' All rows gathered for this relationship are added in one call; the list may be empty
          ' if no type object resolved any rows.
          dcClassificationItem.AddClassifiedRows(classifiedRows)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Converts the classifications of IfcTypeObjects to IfcObjects.
    ''' </summary>
    ''' <param name="model">The DC model.</param>
    Private Sub ConvertIfc4TypeObjectsClassificationsToIfcObjects(ByVal model As DataModel.Model)
      Dim table As DataModel.Table = Nothing

      Dim classificationSystem As New Libraries.DC.Models.Classification.ClassificationSystems(model)
      Dim lookup As New Dictionary(Of Integer, Libraries.DC.Models.Classification.ClassificationSystem)

      If Not model.Tables.TryGetTable($"{GetType(Ifc4.IfcRelAssociatesClassification).Name}", table) Then Return

      For Each classificationRow In table.Rows
        Dim classification As New Ifc4.IfcRelAssociatesClassification(classificationRow)
        Dim relatedObjects = classification.RelatedObjects
        Dim ifcClassificationSelect = classification.RelatingClassification

        ' Unlike the IFC2x3 path, there is no separate notation check; any select that is not a
        ' classification reference is skipped.
        If relatedObjects.Count > 0 AndAlso ifcClassificationSelect IsNot Nothing AndAlso
              TypeOf ifcClassificationSelect Is Ifc4.IfcClassificationReference Then
          Dim classificationReference As Ifc4.IfcClassificationReference = CType(ifcClassificationSelect, Ifc4.IfcClassificationReference)
          Dim ifcClassification As Ifc4.IfcClassification = Nothing
          Dim dcClassificationSystem As Libraries.DC.Models.Classification.ClassificationSystem = Nothing

          ' The helper follows chains of references to the root classification; when none is
          ' found, the unknown system is used, as in the IFC2x3 path.
          If TryGetClassificationSystem(classificationReference, ifcClassification) = False Then

            If lookup.TryGetValue(-1, dcClassificationSystem) = False Then
              dcClassificationSystem = classificationSystem.GetOrAddUnknownClassificationSystem
              lookup.Add(-1, dcClassificationSystem)
            End If
          ElseIf lookup.TryGetValue(ifcClassification.Row.KeyValue, dcClassificationSystem) = False Then

            Dim nameOfClassification As String = ifcClassification.Name

            If String.IsNullOrWhiteSpace(nameOfClassification) Then nameOfClassification = "No name of classification defined"

            dcClassificationSystem = classificationSystem.GetOrAddClassificationSystem(nameOfClassification)

            dcClassificationSystem.Source = ifcClassification.Source
            dcClassificationSystem.Edition = ifcClassification.Edition
            ' The edition date is copied as it is, with no component checks, unlike the IFC2x3
            ' path that builds it from year, month and day.
            dcClassificationSystem.EditionDate = ifcClassification.EditionDate

            lookup.Add(ifcClassification.Row.KeyValue, dcClassificationSystem)
          End If

          ' IFC4 references carry Identification where IFC2x3 used ItemReference, so that value
          ' keys the item here.
          Dim dcClassificationItem As Libraries.DC.Models.Classification.ClassificationItem = classificationSystem.GetOrAddClassificationItem(dcClassificationSystem, classificationReference.Identification, classificationReference.Name)

          dcClassificationItem.Location = classificationReference.Location

          Dim classifiedRows As New List(Of DataModel.Row)
          Dim referencedRows As RowCollection = Nothing

          For Each ifcRoot As Ifc4.IfcRoot In relatedObjects
            If TypeOf ifcRoot Is Ifc4.IfcTypeObject Then
              ' The jump column key comes from GetJumpAttributeIdentityKey, not from a hand-built
              ' string.
              Dim columnIfcTypeObjects As ColumnBase = CType(ifcRoot, ModelRowWrapperBase).Row.Table.Columns(Libraries.IFC4.Identities.GetJumpAttributeIdentityKey($"{NameOf(Ifc4.IfcTypeProduct.RepresentationMaps)}", $"{NameOf(Ifc4.IfcRepresentationMap.MappedRepresentation)}"))

              If columnIfcTypeObjects IsNot Nothing AndAlso ifcRoot.Row.Helper.TryGetReferencedRows(columnIfcTypeObjects, referencedRows) Then
                For Each row As DataModel.Row In referencedRows
                  classifiedRows.Add(row)
                Next
              Else
                ' we do not find referenced object, do nothing probably it is not traversable, we do not have column or something is invalid
              End If
            Else
              classifiedRows.Add(ifcRoot.Row)
            End If
          Next

          dcClassificationItem.AddClassifiedRows(classifiedRows)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Try to get classification system from classification reference. If classification system exist, method return true and set value to classificationSystem.
    ''' </summary>
    ''' <param name="classificationReference">Classification reference.</param>
    ''' <param name="classificationSystem">Returned classification system.</param>
    ''' <returns>True, if classification system exist.</returns>
    Private Function TryGetClassificationSystem(classificationReference As Ifc4.IfcClassificationReference, ByRef classificationSystem As Ifc4.IfcClassification) As Boolean

      ' A reference's source can be a classification or another reference, so both cases are
      ' handled.
      Dim ifcClassificationInterface = classificationReference.ReferencedSource

      If ifcClassificationInterface Is Nothing Then
        Return False
      ElseIf TypeOf ifcClassificationInterface Is Ifc4.IfcClassification Then
        ' Found the root: the out value is set and the function returns True below.
        classificationSystem = CType(ifcClassificationInterface, Ifc4.IfcClassification)
      Else
        If TypeOf ifcClassificationInterface Is Ifc4.IfcClassificationReference Then
          ' Recurses one link up; for example, reference A pointing to reference B pointing to
          ' classification C takes two calls and returns C.
          Return TryGetClassificationSystem(CType(ifcClassificationInterface, Ifc4.IfcClassificationReference), classificationSystem)
        Else
          ' Any other kind of source counts as no classification, and the ByRef argument is left
          ' as it came in.
          Return False
        End If
      End If

      Return True

    End Function

    ''' <summary>
    ''' Strips the prefix and the part after the separator from the text in the identity's cell and adds the result to the row.
    ''' </summary>
    ''' <param name="model">The DC model.</param>
    Private Sub TrimPrefixedIdentityValue(ByVal model As DataModel.Model)

      Dim table As DataModel.Table
      Dim column As ColumnBase = Nothing
      Dim value As String = Nothing

      ' The table is looked up by a fixed name; when it is missing, the routine returns without
      ' work.
      table = model.Tables("TableName")

      If table Is Nothing Then Return

      For Each row As DataModel.Row In table.Rows
        Try
          ' The identity is resolved again for each row inside the Try, so a failure here only
          ' skips that row.
          Dim identity As IdentityBase = DC.GetIdentity("IdentityKey", model)

          column = table.Columns(identity.Key)

          ' Every Continue For in this loop moves on to the next row.
          If column Is Nothing Then Continue For

          Dim cell As DataModel.Cell = row.Cells(column.Key)

          If Not cell.HasValue Then Continue For

          ' A cell whose value is not a StringValue makes this cast throw, and the Catch below
          ' skips the row.
          Dim text As String = CType(cell.Value, DataModel.CellValues.StringValue).Value

          If Not text.StartsWith("Prefix") Then Continue For

          ' Drops the first three characters of the text before the separator is searched for.
          value = text.Substring(3)

          ' Text without the separator is left as it is.
          If Not value.Contains("Separator") Then Continue For

          ' Keeps only the part before the first occurrence of the separator.
          value = value.Substring(0, value.IndexOf("Separator"))

          ' Writes the trimmed text back under the same column key of this row.
          row.Cells.Add(column.Key, value)

          Continue For
        Catch ex As Exception
          ' Any failure for a row is swallowed, and processing moves on to the next row.
          Continue For
        End Try
      Next
    End Sub


#End Region

  End Class

End Namespace
