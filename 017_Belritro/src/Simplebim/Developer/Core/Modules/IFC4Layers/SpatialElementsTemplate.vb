' Extends an existing data model with derived columns by following reference cells from one row to
' another and copying the values found at the end. Apply hands the model to ApplyToModel, which
' first stores the model's IFC version in a field and then runs three passes in a fixed order:
' project actor columns, referenced row values and address values. The first pass ends by filling
' actor address coordinates on the same project table. The second pass ends by writing placement
' texts onto spatial elements. Each pass does nothing unless its named table exists, adds all of
' its columns before walking the rows, and writes a cell only when the source value was actually
' found.
Imports System.Linq
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports CV_Value = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.StringValue
Imports CV_ValueList = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.StringValueList

Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports DC = Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Math.[Double]

Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace simplebim.Developer.Core.Modules.IFC4Layers

  ''' <summary>
  ''' Template module whose properties report a fixed identity and display text, and whose work is
  ''' done by the private passes started from ApplyToModel.
  ''' </summary>
  Public Class SpatialElementsTemplate
    Implements ITemplateModule

    Private mSemanticClassification As SemanticClassification
    ''' <summary>
    ''' Set on every ApplyToModel call before any pass runs; CreateFlatElementTable passes it to
    ''' FlattenHelper when it copies the Name value.
    ''' </summary>
    Private mIfcVersion As IfcVersion

#Region "Properties"

    Public ReadOnly Property Guid As Guid Implements ITemplateModule.Guid
      Get
        ' A new Guid object is built on each read, but always from the same literal, so callers
        ' always see the same identity.
        Return New System.Guid("bdab7350-cead-54a8-cf45-e2dbd1969897")
      End Get
    End Property

    Public ReadOnly Property Name As String Implements ITemplateModule.Name
      Get
        Return "4 Spatial Elements"

      End Get
    End Property

    Public ReadOnly Property Description As String Implements ITemplateModule.Description
      Get
        Return "4 Spatial Elements"
      End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements ITemplateModule.Enabled
      Get
        ' Always reports False.
        Return False
      End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements ITemplateModule.Image
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Works only on the model behind the view; the view itself is not touched here.
    ''' </summary>
    Public Sub Apply(ByVal modelView As ModelView) Implements ITemplateModule.Apply

      ApplyToModel(modelView.Model)

    End Sub

    ''' <summary>
    ''' The version must be read first so that it is set before any step that depends on it. The
    ''' three passes then run in this order, and each adds columns to a different table.
    ''' </summary>
    Friend Sub ApplyToModel(ByVal dataModel As Model)

      mIfcVersion = Identities.GetIfcVersion(dataModel)

      AddProjectActorColumns(dataModel)

      AddReferencedRowValues(dataModel)

      AddAddressValues(dataModel)

    End Sub

    ''' <summary>
    ''' Always reports True, so callers treat both the model and the model view as changed after
    ''' Apply, but the reference geometry as unchanged.
    ''' </summary>
    Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
      Get
        Return True
      End Get
    End Property

    Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule.ModelViewChanged
      Get
        Return True
      End Get
    End Property

    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule.ReferenceGeometryChanged
      Get
        Return False
      End Get
    End Property

#End Region

#Region "SpatialElements and projects"

    ''' <summary>
    ''' For each project row, walks its HasSpatialElement list and keeps only targets in tables
    ''' carrying the BuildingStorey identity. From each such storey it follows the storey's own
    ''' HasSpatialElement reference, then that row's HasAddress reference, and copies the address
    ''' label into one of two new columns, depending on whether the address table is the
    ''' organisation or the person kind.
    ''' </summary>
    Private Sub AddProjectActorColumns(ByRef dataModel As Model)

      Dim ResponsibleActorAddress As ReferenceValueList
      Dim ProjectNumber As CV_Value
      Dim ProjectNumberColumnKey As ColumnBase
      Dim ProjectName As CV_Value
      Dim ProjectNameColumnKey As ColumnBase
      Dim AddressRowKey As ReferenceValue

      ' Pre-set to Nothing because they are passed ByRef to the TryGet helpers. A value left over
      ' from an earlier row is harmless, because a cell is added only when a TryGet call returns
      ' True.
      AddressRowKey = Nothing
      ProjectNumber = Nothing
      ProjectName = Nothing
      ResponsibleActorAddress = Nothing

      If dataModel.Tables.Contains("Project") Then

        Dim projectTable As Table = dataModel.Tables("Project")

        Dim SpatialElementsTableKey As ReferenceValue
        Dim ResponsibleActorOrganizationAddressRowKey As ReferenceValue
        Dim ActorIdentity As SemanticIdentity

        ' The organisation-flavoured identity becomes the column that receives organisation
        ' address labels, kept in ProjectNumberColumnKey.
        ActorIdentity = Identities.GetFlatActorOrganizationIdentity(
          "2.11.12 Responsible_Belegungsplan_Person",
          "2.11.11 Responsible_Belegungsplan",
            dataModel.Cube)

        ProjectNumberColumnKey = projectTable.Columns.Add(ActorIdentity, ColumnType.String)

        ' The person-flavoured identity becomes the column that receives person address labels,
        ' kept in ProjectNameColumnKey. Both columns exist before the row loop, so their keys are
        ' valid for every Cells.Add.
        ActorIdentity = Identities.GetFlatActorPersonIdentity(
         "2.11.14 Responsible_Belegungsplan_Organistaion",
         "2.11.13 Responsible_Belegungsplan",
           dataModel.Cube)

        ProjectNameColumnKey = projectTable.Columns.Add(ActorIdentity, ColumnType.String)

        For Each projectRow As Row In projectTable.Rows

          If projectRow.Helper.TryGetReferenceValueList("2.4.1 HasSpatialElement", ResponsibleActorAddress) Then

            For Each SpatialElementsTableKey In ResponsibleActorAddress
              Dim SpatialElementRow = dataModel.Helper.GetTableRow(SpatialElementsTableKey)

              ' The filter checks the identity of the referenced row's table, not of the row
              ' itself.
              If dataModel.Tables(SpatialElementsTableKey.TableKey).Identities.Contains("2.5.10 BuildingStorey") Then
                Dim ActorOragnizationRow As Row
                ' Cleared for each storey before the single-reference lookup.
                ResponsibleActorOrganizationAddressRowKey = Nothing

                If SpatialElementRow.Helper.TryGetReferenceValue("2.4.1 HasSpatialElement", ResponsibleActorOrganizationAddressRowKey) Then
                  ActorOragnizationRow = dataModel.Helper.GetTableRow(ResponsibleActorOrganizationAddressRowKey)

                  If ActorOragnizationRow.Helper.TryGetReferenceValue("2.4.3 HasAddress", AddressRowKey) Then

                    ' The same variable now holds the address row reached through HasAddress.
                    ActorOragnizationRow = dataModel.Helper.GetTableRow(AddressRowKey)

                    ' Because of the ElseIf, a table that carries both address identities feeds
                    ' only the organisation column.
                    If ActorOragnizationRow.Table.Identities.Contains("2.4.2 Address[Org]") Then

                      If ActorOragnizationRow.Helper.TryGetStringValue("5.4.2 LaberStringValue", ProjectNumber) Then
                        projectRow.Cells.Add(ProjectNumberColumnKey.Key, ProjectNumber)
                      End If

                    ElseIf ActorOragnizationRow.Table.Identities.Contains("2.4.4 Address[Person]") Then
                      If ActorOragnizationRow.Helper.TryGetStringValue("5.4.2 LaberStringValue", ProjectName) Then
                        projectRow.Cells.Add(ProjectNameColumnKey.Key, ProjectName)
                      End If

                    End If
                  End If
                End If
              End If
            Next
          End If
        Next

        ' Runs once, after every project row has been processed, on the same project table.
        AddActorAddressValues(projectTable)

      End If

    End Sub

    ''' <summary>
    ''' Adds a Double column with Max aggregation. For each project row it walks the Actors
    ''' reference list and keeps actor rows in tables carrying the Actor identity whose ActorType
    ''' string is exactly "Organization". It then follows each one's Address reference and copies
    ''' that address row's Coordinates list into the new column.
    ''' </summary>
    Private Sub AddActorAddressValues(ByVal projectTable As Table)

      Dim maxOccurenceLayerPropertyColumn As ColumnBase = projectTable.Columns.Add(DC.Identities.GetIdentity("MaxOccurence", projectTable.Model), ColumnType.Double, AggregationType.Max)
      Dim Property_ As IdentityBase = projectTable.Cube.Identities("Actors")
      Dim ActorTableIdentity As IdentityBase = projectTable.Cube.Identities("Actor")
      Dim StringId As IdentityBase = projectTable.Cube.Identities("ActorType")
      Dim AddressId As IdentityBase = projectTable.Cube.Identities("Address")
      Dim CoordinatesId As IdentityBase = projectTable.Cube.Identities("Coordinates")

      Dim valueCell As Cell
      Dim actorRow As Row
      Dim actorAddressRow As Row
      Dim StringCellValue As String
      Dim Coordinates As DoubleValueList

      For Each projectRow As Row In projectTable.Rows

        ' The cell is read through the Actors identity key, and its status decides whether there
        ' is anything to cast.
        valueCell = projectRow.Cells(Property_.Key)

        ' The cast below is done only when the cell reports a value.
        If valueCell.Status = CellStatus.HasValue Then

          Dim actorCell As ReferenceValueList = CType(valueCell.Value, ReferenceValueList)

          For Each actorReference As ReferenceValue In actorCell

            actorRow = projectTable.Model.Helper.GetTableRow(actorReference)

            If actorRow.Table.Identities.Contains(ActorTableIdentity) Then

              valueCell = actorRow.Cells(StringId.Key)

              If valueCell.Status = CellStatus.HasValue Then

                StringCellValue = CType(valueCell.Value, StringValue).Value

                ' The comparison is an exact string match, so any other ActorType value, including
                ' person actors, is skipped.
                If StringCellValue = "Organization" Then

                  valueCell = actorRow.Cells(AddressId.Key)

                  If valueCell.Status = CellStatus.HasValue Then

                    actorAddressRow = projectTable.Model.Helper.GetTableRow(CType(valueCell.Value, ReferenceValue))

                    ' An address reference that resolves to no row is skipped without writing
                    ' anything.
                    If actorAddressRow IsNot Nothing Then

                      valueCell = actorAddressRow.Cells(CoordinatesId.Key)

                      If valueCell.Status = CellStatus.HasValue Then
                        Coordinates = CType(valueCell.Value, DoubleValueList)
                        projectRow.Cells.Add(maxOccurenceLayerPropertyColumn.Key, Coordinates)
                      End If

                    End If
                  End If
                End If
              End If
            End If

          Next

        End If

      Next

    End Sub

    ''' <summary>
    ''' Only runs when a SourceTable exists. It adds four flat columns named after the referenced
    ''' row's fields, with the list column using Max aggregation. Each row's Reference is then
    ''' followed, and ValueList, FirstValue, SecondValue and ThirdValue are copied over whenever the
    ''' referenced row has them.
    ''' </summary>
    Private Sub AddReferencedRowValues(ByRef dataModel As Model)

      Dim referenceKey As ReferenceValue
      Dim stringList As CV_ValueList
      Dim flatIdentity As SemanticIdentity
      Dim thirdValue As CV_Value
      Dim secondValue As CV_Value
      Dim sourceTable As Table
      Dim firstValue As CV_Value
      Dim listColumn As ColumnBase
      Dim firstColumn As ColumnBase
      Dim secondColumn As ColumnBase
      Dim thirdColumn As ColumnBase
      Dim referencedRow As Row

      sourceTable = Nothing
      stringList = Nothing
      firstValue = Nothing
      secondValue = Nothing
      thirdValue = Nothing
      referenceKey = Nothing

      If dataModel.Tables.Contains("SourceTable") Then

        sourceTable = dataModel.Tables("SourceTable")

        flatIdentity = Identities.GetFlatAddressIdentity("ValueList", "Reference", dataModel.Cube)
        listColumn = sourceTable.Columns.Add(flatIdentity, ColumnType.String, AggregationType.Max)

        flatIdentity = Identities.GetFlatAddressIdentity("FirstValue", "Reference", dataModel.Cube)
        firstColumn = sourceTable.Columns.Add(flatIdentity, ColumnType.String)

        flatIdentity = Identities.GetFlatAddressIdentity("SecondValue", "Reference", dataModel.Cube)
        secondColumn = sourceTable.Columns.Add(flatIdentity, ColumnType.String)

        flatIdentity = Identities.GetFlatAddressIdentity("ThirdValue", "Reference", dataModel.Cube)
        thirdColumn = sourceTable.Columns.Add(flatIdentity, ColumnType.String)

        ' The value variables are not reset between rows. This is safe, because each one is
        ' written only after its TryGet call succeeds for the current row.
        For Each tableRow As Row In sourceTable.Rows

          If tableRow.Helper.TryGetReferenceValue("Reference", referenceKey) Then

            referencedRow = dataModel.Helper.GetTableRow(referenceKey)

            If referencedRow.Helper.TryGetStringValueList("ValueList", stringList) Then
              tableRow.Cells.Add(listColumn.Key, stringList)
            End If

            If referencedRow.Helper.TryGetStringValue("FirstValue", firstValue) Then
              tableRow.Cells.Add(firstColumn.Key, firstValue)
            End If

            If referencedRow.Helper.TryGetStringValue("SecondValue", secondValue) Then
              tableRow.Cells.Add(secondColumn.Key, secondValue)
            End If

            If referencedRow.Helper.TryGetStringValue("ThirdValue", thirdValue) Then
              tableRow.Cells.Add(thirdColumn.Key, thirdValue)
            End If

          End If

        Next

        ' Placement texts on spatial elements are produced only from inside this branch, so they
        ' appear only when the model also has a SourceTable.
        AddLocationTexts(dataModel)

      End If

    End Sub

    ''' <summary>
    ''' Builds a FlatElement table with one row for each SourceElement row that has reference
    ''' geometry. Each new row is created from its source row and stores a back-reference in a
    ''' Reference column. It then takes over the source geometry's actors, the 3D appearance
    ''' override of the source's appearance parent when one exists, and the Name value, which is
    ''' copied through FlattenHelper using the stored IFC version.
    ''' </summary>
    Private Sub CreateFlatElementTable(ByRef dataModel As Model)

      Dim idColumn As ColumnBase
      Dim flatRow As Row
      Dim flatTable As Table
      Dim sourceTable As Table

      sourceTable = dataModel.Tables("SourceElement")

      ' Everything below depends on the lookup having yielded a table.
      If sourceTable IsNot Nothing Then

        flatTable = dataModel.Tables.Add(DC.Identities.GetIdentity("FlatElement", dataModel))
        idColumn = flatTable.Columns.Add(DC.Identities.GetIdentity("SourceElement", dataModel), ColumnType.Reference)

        For Each sourceRow As Row In sourceTable.Rows

          If sourceRow.HasReferenceGeometry Then

            flatRow = flatTable.Rows.Add(sourceRow)
            flatRow.Cells.Add(idColumn.Key, sourceRow.Reference)
            ' The flat row's geometry merges in the source geometry's actors, so the flat row
            ' shows the same shapes.
            flatRow.ReferenceGeometry.MergeActors(sourceRow.ReferenceGeometry)

            If sourceRow.HasAppearance3DParent Then
              If sourceRow.Appearance3DParent.HasAppearance3DOverride Then
                flatRow.SetAppearance3DOverride(sourceRow.Appearance3DParent.Appearance3DOverride.Key)
              End If
            End If

            ' The Name column is located in the source table through its flat attribute identity
            ' key.
            FlattenHelper.TransferCellValue(sourceTable, sourceTable.Columns(Identities.GetFlatAttributeIdentityKey("Name")), sourceRow, flatTable, flatRow, mIfcVersion)

          End If

        Next

      End If

    End Sub

    ''' <summary>
    ''' For each spatial element, follows ObjectPlacement, then RelativePlacement, then Location and
    ''' RefDirection. It builds the text "X: x, Y: y, Z: z, Angle: a" and writes it into a string
    ''' column classified as passport_ID. An existing column named Coordinate is reused instead of
    ''' creating a new one.
    ''' </summary>
    Private Sub AddLocationTexts(ByVal dataModel As Model)

      Dim CoordinateColumn As ColumnBase
      Dim ConstructionDatePropertyIdentiy As IdentityBase
      Dim locationText As String
      Dim ClassificationIdPassportID As ClassificationBase
      Dim angleValue As String
      Dim SpatialElementsTable As Table
      Dim xValue As String
      Dim yValue As String
      Dim zValue As String
      Dim ObjectPlacementRow As Row
      Dim PlacementRow As Row
      Dim LocationRow As Row
      Dim DirectionRow As Row
      Dim CoordinateValueList As MeasureValueList
      Dim DirectionValueList As DoubleValueList
      Dim directionX As Double
      Dim directionY As Double
      Dim radians As Double
      Dim angle As Double

      xValue = String.Empty
      yValue = String.Empty
      zValue = String.Empty

      angleValue = String.Empty
      locationText = String.Empty

      ClassificationIdPassportID = DC.Classifications.GetClassificationIdentity("passport_ID", dataModel)

      SpatialElementsTable = dataModel.Tables("SpatialElement")

      ' Add Coordinate Column
      ConstructionDatePropertyIdentiy = DC.Identities.GetIdentity("Construction_Date", dataModel)
      ' This metadata is set on the shared identity even when the SpatialElement table turns out
      ' to be missing.
      ConstructionDatePropertyIdentiy.Metadata.SetItem("Ref 1")

      If SpatialElementsTable Is Nothing Then Exit Sub

      'propertycolumn for storing textcontent of Coordinate and Angle
      If SpatialElementsTable.Columns.Contains("Coordinate") Then
        CoordinateColumn = SpatialElementsTable.Columns("Coordinate")
      Else
        CoordinateColumn = SpatialElementsTable.Columns.Add(ConstructionDatePropertyIdentiy, ColumnType.String)
        CoordinateColumn.Classifications.Add(ClassificationIdPassportID)
      End If

      For Each spatialElementRow As Row In SpatialElementsTable.Rows

        ' Reset for each row so that coordinates or an angle from the previous element cannot leak
        ' into this element's text.
        ObjectPlacementRow = Nothing
        locationText = String.Empty
        xValue = String.Empty
        yValue = String.Empty
        zValue = String.Empty
        angleValue = String.Empty

        If spatialElementRow.Helper.TryGetReferencedRow("ObjectPlacement", ObjectPlacementRow) Then

          PlacementRow = Nothing

          If ObjectPlacementRow.Helper.TryGetReferencedRow("RelativePlacement", PlacementRow) Then

            LocationRow = Nothing

            If PlacementRow.Helper.TryGetReferencedRow("Location", LocationRow) Then

              CoordinateValueList = Nothing

              If LocationRow.Helper.TryGetMeasureValueList("Coordinates", CoordinateValueList) Then

                ' A coordinate list without exactly three entries skips the whole element, so no
                ' text is written even if a direction exists.
                If CoordinateValueList.Count <> 3 Then Continue For

                ' Each ordinate is formatted in the model's length unit.
                xValue = Application.UnitUtility.MeasureValueString(CoordinateValueList.Items(0).Value, dataModel.Units.LengthUnit)
                yValue = Application.UnitUtility.MeasureValueString(CoordinateValueList.Items(1).Value, dataModel.Units.LengthUnit)
                zValue = Application.UnitUtility.MeasureValueString(CoordinateValueList.Items(2).Value, dataModel.Units.LengthUnit)

              End If

            End If

            DirectionRow = Nothing

            ' With no RefDirection the angle shows as "-". If the direction row exists but has no
            ' DirectionRatios, the angle stays empty and the text ends in "Angle: ".
            If PlacementRow.Helper.TryGetReferencedRow("RefDirection", DirectionRow) Then

              DirectionValueList = Nothing

              If DirectionRow.Helper.TryGetDoubleValueList("DirectionRatios", DirectionValueList) Then

                directionX = 0
                directionY = 0
                angle = 0

                ' Only the first two ratios are used, so the direction is projected onto the XY
                ' plane before it is normalised. For example, (0, 5, 2) becomes (0, 1) and hits
                ' the exact 90 case.
                directionX = DirectionValueList.Items(0)
                directionY = DirectionValueList.Items(1)

                Dim direction As New Vector3(directionX, directionY, 0)
                direction = direction.Norm()

                directionX = direction.mX
                directionY = direction.mY

                ' The exact comparisons catch only axis-aligned directions. Every other direction
                ' goes through Atan of y over the absolute value of x, giving a result between
                ' -π/2 and π/2.
                If directionX = 0 AndAlso directionY = 1 Then
                  angle = 90
                ElseIf directionX = 0 AndAlso directionY = -1 Then
                  angle = 270
                ElseIf directionX = 1 AndAlso directionY = 0 Then
                  angle = 0
                ElseIf directionX = -1 AndAlso directionY = 0 Then
                  angle = 180
                Else
                  radians = 0
                  radians = System.Math.Atan(directionY / System.Math.Abs(directionX))

                  ' Reflects the angle into the left half-plane. For example, ratios (-1, 1)
                  ' normalise to (-0.7071, 0.7071), Atan gives π/4, and π - π/4 = 3π/4 (135°).
                  ' Ratios (1, -1) give -π/4 (-45°) instead of a value above 270.
                  If directionX < 0 Then
                    radians = System.Math.PI - radians
                  End If

                  angle = Matrix4.Rad2deg(radians)
                End If

                ' Rounded to three decimals. ToString formats the number with the current culture,
                ' so the decimal separator follows the machine's settings.
                Dim roundedAngle As Double = System.Math.Round(angle, 3)
                angleValue = roundedAngle.ToString()

              End If

            Else

              angleValue = "-"

            End If

            ' Built whenever a relative placement was found, even if Location was missing, in
            ' which case X, Y and Z stay empty.
            locationText = "X: " & xValue & ", Y: " & yValue & ", Z: " & zValue & ", Angle: " & angleValue & ""

          End If

        End If

        ' Elements without an ObjectPlacement or RelativePlacement end with empty text and get no
        ' cell.
        If Not String.IsNullOrEmpty(locationText) Then
          spatialElementRow.Cells.Add(CoordinateColumn.Key, locationText)
        End If

      Next

    End Sub

    ''' <summary>
    ''' Works on the Address table. It adds four columns, with the first using Max aggregation. Each
    ''' row's Reference is followed, and the referenced row's Labels list, Label, Name and
    ''' Description are copied into those columns in that order when present.
    ''' </summary>
    Private Sub AddAddressValues(ByRef dataModel As Model)

      Dim SpaceRowKey As ReferenceValue
      Dim ProjectNumber As CV_ValueList
      Dim ProjectNumberColumn As ColumnBase
      Dim ProjectTable As Table
      Dim ActorIdentity As SemanticIdentity
      Dim ActorPersonLabel As CV_Value
      Dim ActorPersonLabelColumn As ColumnBase
      Dim ActorAddress As CV_Value
      Dim ActorAddressColumn As ColumnBase
      Dim ActorOrganizationLabel As CV_Value
      Dim ActorOrganizationLabelColumn As ColumnBase

      Dim SpaceRow As Row

      ProjectTable = Nothing
      ProjectNumber = Nothing
      ActorOrganizationLabel = Nothing
      ActorAddress = Nothing
      ActorPersonLabel = Nothing
      SpaceRowKey = Nothing

      If dataModel.Tables.Contains("Address") Then

        ProjectTable = dataModel.Tables("Address")

        ' The first column's identity is built from two numbered names, and that column receives
        ' the Labels list.
        ActorIdentity = Identities.GetFlatAddressIdentity(
          "2.11.13 Responsible_Belegungsplan",
          "2.11.16 Responsible_Belegungsplan_Organistaion",
          dataModel.Cube)

        ProjectNumberColumn = ProjectTable.Columns.Add(ActorIdentity, ColumnType.String, AggregationType.Max)

        ActorIdentity = Identities.GetFlatAddressIdentity(
          "2.11.12 Responsible_Belegungsplan_Person",
          "2.11.15 Responsible_Belegungsplan_Organistaion",
          dataModel.Cube)

        ' The second column receives the single Label string.
        ActorOrganizationLabelColumn = ProjectTable.Columns.Add(ActorIdentity, ColumnType.String)

        ActorIdentity = Identities.GetFlatAddressIdentity("Name", "Reference", dataModel.Cube)

        ActorAddressColumn = ProjectTable.Columns.Add(ActorIdentity, ColumnType.String)

        ActorIdentity = Identities.GetFlatAddressIdentity("Description", "Reference", dataModel.Cube)

        ActorPersonLabelColumn = ProjectTable.Columns.Add(ActorIdentity, ColumnType.String)

        For Each ProjectRow As Row In ProjectTable.Rows

          ' Rows without a Reference cell are left unchanged. For the others, only the fields
          ' actually found on the referenced row are written.
          If ProjectRow.Helper.TryGetReferenceValue("Reference", SpaceRowKey) Then

            SpaceRow = dataModel.Helper.GetTableRow(SpaceRowKey)

            If SpaceRow.Helper.TryGetStringValueList("Labels", ProjectNumber) Then
              ProjectRow.Cells.Add(ProjectNumberColumn.Key, ProjectNumber)
            End If

            If SpaceRow.Helper.TryGetStringValue("Label", ActorOrganizationLabel) Then
              ProjectRow.Cells.Add(ActorOrganizationLabelColumn.Key, ActorOrganizationLabel)
            End If

            If SpaceRow.Helper.TryGetStringValue("Name", ActorAddress) Then
              ProjectRow.Cells.Add(ActorAddressColumn.Key, ActorAddress)
            End If

            If SpaceRow.Helper.TryGetStringValue("Description", ActorPersonLabel) Then
              ProjectRow.Cells.Add(ActorPersonLabelColumn.Key, ActorPersonLabel)
            End If

          End If

        Next

      End If

    End Sub

#End Region

#Region "Helper functions"

#End Region

  End Class

End Namespace
