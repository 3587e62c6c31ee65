' Adds flat attribute columns to model tables, so that group membership and related quantity
' attributes appear as ordinary cells. AssignInputTableFilter resolves one shared classification
' identity and pairs of column identities, then calls Map once per row-group classification. Map
' writes each group's name into every member row, and for the first pair it also writes a group
' property value. AssignRelatedQuantities works on up to three named tables through the Assign and
' Create helpers, which reuse a column keyed by its flat attribute identity or create one, then
' apply FlatAspect. InputTableFilter depends on the fields mInputTable and mTableFilter.
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4

Namespace simplebim.Developer.Core.Modules.IFC4Layers

  Partial Public NotInheritable Class IFCFlatLayer
    Implements ILayerModule
    Implements IWithProgressReporting
    Implements IWithModuleConfiguration

#Region "Members"

#Region "Private "


    ''' <summary>
    ''' Table that InputTableFilter accepts by reference, whatever its classifications.
    ''' </summary>
    Private mInputTable As DataModel.Table

    ''' <summary>
    ''' Classification that lets any other table pass InputTableFilter.
    ''' </summary>
    Private mTableFilter As ClassificationKey
#End Region

#End Region

#Region "Methods"

#Region "Private Methods"

    ''' <summary>
    ''' Accepts a table when it is the input table itself (reference identity, not equality) or
    ''' carries mTableFilter among its classifications; OrElse skips the classification lookup for
    ''' the input table.
    ''' </summary>
    Private Function InputTableFilter(oTable As Table) As Boolean
      Return oTable Is mInputTable OrElse oTable.Classifications.Contains(mTableFilter)
    End Function

    ''' <summary>
    ''' Returns True and hands back the identity only when the flat identity for the column and IFC
    ''' version is a SemanticIdentity; any other result, including Nothing, returns False and leaves
    ''' oIdentity as the caller passed it.
    ''' </summary>
    Friend Function FlatAttributeFilter(oColumn As ColumnBase, oVersion As IfcVersion, ByRef oIdentity As SemanticIdentity) As Boolean
      Dim oFlatIdentity As IdentityBase
      oFlatIdentity = Identities.GetFlatIdentity(oColumn, oVersion)

      If TypeOf oFlatIdentity Is SemanticIdentity Then
        oIdentity = DirectCast(oFlatIdentity, SemanticIdentity)
        Return True
      Else
        Return False
      End If
    End Function

    Private Sub AssignInputTableFilter()

      Dim oClassification As ClassificationBase
      Dim oIdentity As SemanticIdentity = Nothing
      Dim oAttributeIdentity As SemanticIdentity
      ' One classification identity is shared by every column Map touches, so all columns created
      ' or reused below are tagged the same way.
      Dim oClassID = DC.Classifications.GetClassificationIdentity(GetString(&H676A), mModel)

      'Assign classifications
      oAttributeIdentity = DC.Identities.GetIdentity(GetString(&H678A), mModel)
      ' Metadata is set on the identity before Map uses it to create columns.
      oAttributeIdentity.Metadata.SetItem(GetString(&H67A8))
      ' Only this first mapping has a second, value identity; later calls clear oIdentity so that
      ' Map writes just the group name.
      oIdentity = DC.Identities.GetIdentity(GetString(&H67C4), mModel)
      oIdentity.Metadata.SetItem(GetString(&H67F0))

      oClassification = mModel.Cube.Classifications(GetString(&H680C))
      Map(oClassification, oAttributeIdentity, oIdentity, oClassID)

      oAttributeIdentity = DC.Identities.GetIdentity(GetString(&H6832), mModel)
      oAttributeIdentity.Metadata.SetItem(GetString(&H6860))

      ' Clearing is required: without it the value identity from the first mapping would carry
      ' over, and Map would add value columns for every later classification as well.
      oIdentity = Nothing
      oClassification = mModel.Cube.Classifications(GetString(&H687C))
      Map(oClassification, oAttributeIdentity, oIdentity, oClassID)

      oAttributeIdentity = DC.Identities.GetIdentity(GetString(&H68B2), mModel)
      oAttributeIdentity.Metadata.SetItem(GetString(&H68E8))

      oIdentity = Nothing
      oClassification = mModel.Cube.Classifications(GetString(&H6904))
      Map(oClassification, oAttributeIdentity, oIdentity, oClassID)

      oAttributeIdentity = DC.Identities.GetIdentity(GetString(&H6942), mModel)
      oAttributeIdentity.Metadata.SetItem(GetString(&H697A))

      oIdentity = Nothing
      oClassification = mModel.Cube.Classifications(GetString(&H6996))
      Map(oClassification, oAttributeIdentity, oIdentity, oClassID)

      oAttributeIdentity = DC.Identities.GetIdentity(GetString(&H69D6), mModel)
      oAttributeIdentity.Metadata.SetItem(GetString(&H69F2))

      oIdentity = Nothing
      oClassification = mModel.Cube.Classifications(GetString(&H6A0E))
      Map(oClassification, oAttributeIdentity, oIdentity, oClassID)

      oAttributeIdentity = DC.Identities.GetIdentity(GetString(&H6A32), mModel)
      oAttributeIdentity.Metadata.SetItem(GetString(&H6A4C))

      oIdentity = Nothing
      oClassification = mModel.Cube.Classifications(GetString(&H6A68))
      Map(oClassification, oAttributeIdentity, oIdentity, oClassID)

      oAttributeIdentity = DC.Identities.GetIdentity(GetString(&H6A8A), mModel)
      oAttributeIdentity.Metadata.SetItem(GetString(&H6ABE))

      oIdentity = Nothing
      oClassification = mModel.Cube.Classifications(GetString(&H6ADA))
      Map(oClassification, oAttributeIdentity, oIdentity, oClassID)

    End Sub

    ''' <summary>
    ''' Walks every manual row group with the given classification and, for each member row, makes
    ''' sure the attribute column exists in that row's table, tags it with oClassID and stores the
    ''' group name; when oIdentity is given it does the same for a second column holding the group's
    ''' resolved property value.
    ''' </summary>
    Private Sub Map(oClassification As ClassificationBase,
                    oAttributeIdentity As IdentityBase,
                    oIdentity As IdentityBase,
                    oClassID As ClassificationBase)

      Dim oColumn As ColumnBase
      Dim oProperty As RowGroupProperty
      Dim oValueIdentity As IdentityBase

      oColumn = Nothing
      oProperty = Nothing
      ' Key of the group property whose value fills the second column; it is resolved once per
      ' call, not once per row.
      oValueIdentity = Identities.GetFlatAttributeIdentity(GetString(&H6B1C), mModel.Cube)

      For Each oGroup As ManualRowGroup In mModel.Groups.GetGroupsByClassification(oClassification, False)
        For Each oRow As Row In oGroup.Rows

          ' TryGetColumn fills oColumn when the row's table already has the column; otherwise a
          ' string column is added, so rows from different tables each get a column in their own
          ' table.
          If Not oRow.Table.TryGetColumn(oAttributeIdentity, oColumn) Then
            oColumn = oRow.Table.Columns.Add(oAttributeIdentity, ColumnType.String)
          End If
          ' Tagging happens on both reused and new columns, so a column that already existed also
          ' gains the classification.
          oColumn.Classifications.Add(oClassID)
          ' A row that belongs to two groups of the same classification is visited once per group.
          oRow.Cells.Add(oColumn.Key, oGroup.Name)

          If oIdentity IsNot Nothing Then
            If Not oRow.Table.TryGetColumn(oIdentity, oColumn) Then
              oColumn = oRow.Table.Columns.Add(oIdentity, ColumnType.String)
            End If
            oColumn.Classifications.Add(oClassID)

            oProperty = oGroup.GroupProperties(oValueIdentity)
            ' Rows whose group lacks the property, or whose value resolves to Nothing, get no cell
            ' in the value column.
            If oProperty IsNot Nothing AndAlso oProperty.ResolvedValue IsNot Nothing Then
              oRow.Cells.Add(oColumn.Key, oProperty.ResolvedValue.ToString())
            End If
          End If

        Next
      Next

    End Sub

    ''' <summary>
    ''' Shared and given the model explicitly, so it uses no instance state. Each of the three
    ''' tables is looked up by name, and its block is skipped when the lookup yields Nothing.
    ''' </summary>
    Private Shared Sub AssignRelatedQuantities(oClassification As ClassificationBase,
                                               oModel As Model)
      Dim oInputTable = oModel.Tables(GetString(&H6B36))
      Dim oTable = oModel.Tables(GetString(&H6B56))
      Dim oAreaTable = oModel.Tables(GetString(&H6B72))

      If oTable IsNot Nothing Then

        'Make sure that all the columns exist
        AssignFlatAttributeColumn(oTable, GetString(&H6B98), GetString(&H6BB4), oClassification)
        AssignFlatAttributeColumn(oTable, GetString(&H6BE8), GetString(&H6C04), oClassification)
        AssignStringAttributeColumn(oTable, GetString(&H6C18), GetString(&H6C34), oClassification)
        AssignStringAttributeColumn(oTable, GetString(&H6C58), GetString(&H6C74), oClassification)

        AssignFlatAttributeColumn(oTable, GetString(&H6C92), GetString(&H6CAC), oClassification)
        ' Unlike the Assign variants, this finds or creates the column without passing it to
        ' FlatAspect.
        FindOrCreateStringAttributeColumn(oTable, GetString(&H6CE0), GetString(&H6CFA), oClassification)
        AssignStringAttributeColumn(oTable, GetString(&H6D2E), GetString(&H6D48), oClassification)

      End If

      ' Same helpers as above, applied to the second named table with its own attribute set.
      If oInputTable IsNot Nothing Then
        AssignFlatAttributeColumn(oInputTable, GetString(&H6D66), GetString(&H6D86), oClassification)
        AssignFlatAttributeColumn(oInputTable, GetString(&H6DBA), GetString(&H6DDA), oClassification)

        AssignStringAttributeColumn(oInputTable, GetString(&H6DEE), GetString(&H6E0E), oClassification)
        AssignStringAttributeColumn(oInputTable, GetString(&H6E32), GetString(&H6E52), oClassification)

        AssignFlatAttributeColumn(oInputTable, GetString(&H6E70), GetString(&H6E8E), oClassification)
        AssignStringAttributeColumn(oInputTable, GetString(&H6EC2), GetString(&H6EE0), oClassification)

      End If

      ' The third table gets a single boolean attribute column.
      If oAreaTable IsNot Nothing Then
        AssignFlatAttributeColumn(oAreaTable, GetString(&H6F04), GetString(&H6F28), oClassification)

      End If

    End Sub

    Private Shared Function FindOrCreateStringAttributeColumn(oTable As Table,
                                                              sName As String,
                                                              sAttribute As String,
                                                              oClassification As ClassificationBase) As ColumnBase
      Dim oColumn As StringColumn

      ' Lookup is by the key form of the flat attribute identity; an existing column is returned
      ' as found, without adding oClassification.
      Dim oAttrIdentity = Identities.GetFlatAttributeIdentityKeyForType(sAttribute)

      If oTable.Columns.Contains(oAttrIdentity) Then
        oColumn = oTable.Columns(oAttrIdentity)
      Else
        oColumn = CreateStringColumn(oTable, sAttribute, oClassification, oTable.Model)
      End If

      Return oColumn

    End Function

    ''' <summary>
    ''' Boolean counterpart of AssignStringAttributeColumn: it reuses the column by identity key or
    ''' creates one through CreateBooleanColumn, which also receives the table name and sName, then
    ''' applies FlatAspect to either result.
    ''' </summary>
    Private Shared Function AssignFlatAttributeColumn(oTable As Table,
                                                      sName As String,
                                                      sAttribute As String,
                                                      oClassification As ClassificationBase) As ColumnBase
      Dim oColumn As BooleanColumn
      Dim oAttrIdentity = Identities.GetFlatAttributeIdentityKeyForType(sAttribute)

      If oTable.Columns.Contains(oAttrIdentity) Then
        oColumn = oTable.Columns(oAttrIdentity)
      Else
        oColumn = CreateBooleanColumn(oTable, oTable.Name, sName, sAttribute, oClassification, oTable.Model)
      End If
      ' Applied to reused columns too, so running AssignRelatedQuantities again reapplies the
      ' aspect to columns it made earlier.
      FlatAspect(oColumn)
      Return oColumn
    End Function

    ''' <summary>
    ''' Reuses the column keyed by the flat attribute identity, or creates a string column
    ''' classified with oClassification. FlatAspect is then applied in either case.
    ''' </summary>
    Private Shared Function AssignStringAttributeColumn(oTable As Table,
                                                        sName As String,
                                                        sAttribute As String,
                                                        oClassification As ClassificationBase) As ColumnBase
      Dim oColumn As StringColumn

      Dim oAttrIdentity = Identities.GetFlatAttributeIdentityKeyForType(sAttribute)

      If oTable.Columns.Contains(oAttrIdentity) Then
        oColumn = oTable.Columns(oAttrIdentity)
      Else
        oColumn = CreateStringColumn(oTable, sAttribute, oClassification, oTable.Model)
      End If

      FlatAspect(oColumn)
      Return oColumn

    End Function

    ''' <summary>
    ''' Builds the full flat attribute identity in the model's cube, adds a string column for it and
    ''' tags that column with the classification's key.
    ''' </summary>
    Private Shared Function CreateStringColumn(oTable As Table,
                                               sAttribute As String,
                                               oClassification As ClassificationBase,
                                               oModel As Model) As StringColumn

      Dim oIdentity As SemanticIdentity
      Dim oColumn As StringColumn

      oIdentity = Identities.GetFlatAttributeIdentityForType(sAttribute, oModel.Cube)
      oColumn = oTable.Columns.Add(oIdentity, ColumnType.String)
      ' Only newly created columns get this classification here; the Assign helpers leave the
      ' classifications of existing columns as they are.
      oColumn.Classifications.Add(oClassification.Key)
      Return oColumn

    End Function

#End Region

#End Region

  End Class

End Namespace
