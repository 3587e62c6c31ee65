Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Progress

Partial Public NotInheritable Class FlatLayer
    Implements ILayerModule, IWithProgressReporting, IWithModuleConfiguration

    Private m_UnitRelationships As Dictionary(Of Units.UnitType, Units.UnitDefinitionBase)

#Region "Layer coordination"

    ''' <summary>
    ''' Rebuilds the unit collection on every call. Without an IfcProject table it stays empty, so
    ''' no global model unit is set.
    ''' </summary>
    Private Sub CreateMeasureColumns(ByVal m As Model)
        Dim ISDB As Table                   'IfcProject table
        Dim UID As KeyValuePair(Of Units.UnitType, Units.UnitDefinitionBase)
        Dim u2 As KeyValuePair(Of Units.UnitType, Units.UnitDefinitionBase)
        Dim r As Row
        Dim c As Columns.StringColumn
        'Initialize the unit collection
        m_UnitRelationships = New Dictionary(Of Units.UnitType, Units.UnitDefinitionBase)

        ISDB = m.Tables(Libraries.IFC2x3.Identities.GetEntityIdentityKey("IfcProject"))
        If Not ISDB Is Nothing Then
            'Read all units relevant for attributes 
            For Each r In ISDB.Rows
                'Get unit collection
                m_UnitRelationships = Libraries.IFC2x3.Functions.GetUnits(m)
                'For all units
                For Each u2 In m_UnitRelationships
                    'Get the measure column
                    c = CreateMeasureColumn(ISDB, u2.Value.UnitType, m)
                    ' CreateMeasureColumn returns Nothing when the column for this unit type
                    ' already exists, so that unit gets no symbol cell on this row.
                    If Not c Is Nothing Then
                        'Add the unit symbol to the measure column
                        r.Cells.Add(c.Key, u2.Value.UnitSymbol)
                    End If
                Next
            Next
        End If

        'Assign global model measure units
        For Each UID In m_UnitRelationships
            'Set global model units
            If TypeOf UID.Value Is Units.LengthUnit Then
                m.Units.LengthUnit = CType(UID.Value, Units.Units.LengthUnit)
            ElseIf TypeOf UID.Value Is Units.AreaUnit Then
                m.Units.AreaUnit = CType(UID.Value, Units.Units.AreaUnit)
            ElseIf TypeOf UID.Value Is Units.VolumeUnit Then
                m.Units.VolumeUnit = CType(UID.Value, Units.Units.VolumeUnit)
            ElseIf TypeOf UID.Value Is Units.MassUnit Then
                m.Units.MassUnit = CType(UID.Value, Units.Units.MassUnit)
            ElseIf TypeOf UID.Value Is Units.AngleUnit Then
                m.Units.AngleUnit = CType(UID.Value, Units.Units.AngleUnit)
            ElseIf (TypeOf UID.Value Is Units.PowerUnit) Then
                m.Units.PowerUnit = CType(UID.Value, Units.Units.PowerUnit)
            ElseIf (TypeOf UID.Value Is Units.TimeUnit) Then
                m.Units.TimeUnit = CType(UID.Value, Units.Units.TimeUnit)
            ElseIf (TypeOf UID.Value Is Units.CountUnit) Then
                m.Units.CountUnit = CType(UID.Value, Units.Units.CountUnit)
            ElseIf (TypeOf UID.Value Is Units.TemperatureUnit) Then
                m.Units.TemperatureUnit = CType(UID.Value, Units.Units.TemperatureUnit)
            ElseIf (TypeOf UID.Value Is Units.LinearVelocityUnit) Then
                m.Units.LinearVelocityUnit = CType(UID.Value, Units.Units.LinearVelocityUnit)
            ElseIf (TypeOf UID.Value Is Units.VolumetricFlowrateUnit) Then
                m.Units.VolumetricFlowrateUnit = CType(UID.Value, Units.Units.VolumetricFlowrateUnit)
            ElseIf (TypeOf UID.Value Is Units.ThermalTransmittanceUnit) Then
                m.Units.ThermalTransmittanceUnit = CType(UID.Value, Units.Units.ThermalTransmittanceUnit)
            ElseIf (TypeOf UID.Value Is Units.PressureUnit) Then
                m.Units.PressureUnit = CType(UID.Value, Units.Units.PressureUnit)
            ElseIf (TypeOf UID.Value Is Units.SoundPressureUnit) Then
                m.Units.SoundPressureUnit = CType(UID.Value, Units.Units.SoundPressureUnit)
            ElseIf (TypeOf UID.Value Is Units.ForceUnit) Then
                m.Units.ForceUnit = CType(UID.Value, Units.Units.ForceUnit)
            ElseIf (TypeOf UID.Value Is Units.ElectricCurrentUnit) Then
                m.Units.ElectricCurrentUnit = CType(UID.Value, Units.Units.ElectricCurrentUnit)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns Nothing and reports a warning if the table already has the column for this unit
    ''' type. Otherwise it returns a new string column classified as both property and attribute.
    ''' </summary>
    Private Function CreateMeasureColumn(ByVal o As Table, ByVal x As Units.UnitType, ByVal y As Model) As Columns.StringColumn
        Dim SI As SemanticIdentity
        Dim MCOL As Columns.StringColumn = Nothing

        ' The column key comes from the unit type and the model, so two units that map to the same
        ' key collide in the check below.
        SI = Libraries.IFC2x3.Identities.GetFlatUnitIdentity(x, y)
        'Test if the column already exists
        If o.Columns.Contains(SI.Key) Then
            Application.ReportWarning(String.Format("Attribute {0} not modeled in site database because of double use of same IFC measure.", x))
        Else
            'Add a new column for the unit type
            MCOL = CType(o.Columns.Add(SI, Columns.ColumnType.String), Columns.StringColumn)
            Classify(MCOL)
            MCOL.Classifications.Add(Libraries.DC.Classifications.GetClassificationIdentity(FlatDataScope.classProperty, y))
            MCOL.Classifications.Add(Libraries.DC.Classifications.GetClassificationIdentity(FlatDataScope.classAttribute, y))
        End If
        Return MCOL
    End Function
    ''' <summary>
    ''' The model must contain an IfcProject table here, because its table type is read without a
    ''' Nothing check.
    ''' </summary>
    Private Sub MergeTo(ByVal m As Model)
        Dim s3 As ColumnBase
        Dim pr As CellValues.ReferenceValue
        Dim row4 As Row
        Dim tx As Table
        Dim DK As ClassificationKey
        Dim StrTT As String
        Dim c As Cell
        Dim r2v As CellValues.ReferenceValueList
        Dim o As Table
        Dim tt As TableType
        Dim CS As ClassificationBase
        Dim HierarchyName As String

        s3 = Nothing
        row4 = Nothing
        o = m.Tables(Libraries.IFC2x3.Identities.GetEntityIdentityKey(IFCEntities.IfcProject))
        ' The table type is captured before merging so it can be restored after the merge at the
        ' end.
        tt = o.TableType
        HierarchyName = Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey(FlatDataScope.unitDiscipline)
        CS = m.Cube.Classifications(HierarchyName)
        DK = CS.Key

        For Each tx In m.Tables
            ' Only tables classified in the unit-discipline hierarchy are followed.
            If (tx.Classifications).Contains(DK) Then
                'Report progress
                RaiseEvent ProgressInfoChanged(String.Format(" Table: {0}", tx.Name))

                StrTT = Libraries.IFC2x3.Identities.GetJumpAttributeIdentityKey("jumpSourceTable", "jumpSourceColumn")

                ' Tables without the jump column are skipped. TryGetColumn fills s3 on success.
                If tx.TryGetColumn(StrTT, s3) Then
                    For Each c In s3.Cells
                        ' Only valid cells are read, and their value is expected to be a reference
                        ' list.
                        If (c.Status = CellStatus.Valid) Then
                            r2v = CType((c).Value, CellValues.ReferenceValueList)
                            For Each pr In r2v
                                ' References that do not resolve to a row are skipped.
                                If pr.TryGetRow(m, row4) Then
                                    ' The top-level call passes False. Recursive calls for nested
                                    ' references pass True.
                                    ghOnDelegateToReport1(c.Row, row4, False, m)
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Next

        'Assign global unit code to IfcProject
        o = m.Tables(Libraries.IFC2x3.Identities.GetEntityIdentityKey(IFCEntities.IfcProject))
        ' If merging changed the IfcProject table type, it is converted back, but only when the
        ' tables allow that conversion.
        If o.TableType <> tt Then
            If m.Tables.CanConvertTo(o, tt) Then
                m.Tables.ConvertTo(o, tt)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Merges referenced row rx into source row s. Only the first branch whose test matches runs.
    ''' </summary>
    Private Sub ghOnDelegateToReport1(ByVal s As Row, ByVal rx As Row, ByVal C As Boolean, ByVal m As Model)
        Dim s3c As ColumnBase
        Dim c3 As Cell
        Dim r3i As Row
        Dim s3 As Table
        Dim trx As Table
        Dim SJRC As String
        Dim sourceColumn As ColumnBase
        Dim refs As CellValues.ReferenceValueList

        s3c = Nothing
        r3i = Nothing
        c3 = Nothing
        s3 = s.Table
        trx = rx.Table

        'Look for the source attribute in the referenced table
        sourceColumn = trx.Columns(Libraries.IFC2x3.Identities.GetJumpAttributeIdentityKey("jumpSourceTable", "jumpSourceColumn"))
        ' SJRC is the referenced row's source value, the placeholder text when that cell is not
        ' valid, or empty when the column is absent.
        If sourceColumn IsNot Nothing Then
            With rx.Cells(sourceColumn.Key)
                If .Status = CellStatus.Valid Then
                    SJRC = CType(.Value, CellValues.StringValue).Value
                Else
                    SJRC = "No values found"
                End If
            End With
        Else
            SJRC = ""
        End If

        If trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            MergeLabeledRow(s3, s, trx, rx, SJRC, C, m)
        ElseIf trx.Classifications.Contains(Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey(FlatDataScope.unitDiscipline)) Then
            ' Classifications are applied first. Then every row in the reference list is merged
            ' into the same source row s, with C set to True.
            ApplyClassifications(s, rx, m)
            If trx.TryGetColumn("", s3c) Then
                c3 = rx.Cells(s3c.Key)
                If c3.Status = CellStatus.Valid Then
                    refs = CType(c3.Value, CellValues.ReferenceValueList)
                    For Each r3i In refs.Rows(m)
                        ghOnDelegateToReport1(s, r3i, True, m)
                    Next
                End If
            End If
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            MergeLabeledValueRow(s3, s, trx, rx, SJRC, C, m)
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(IFCEntities.IfcSIUnit)) Then
            MergeSIUnitRow(s3, s, trx, rx, C, m)
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(IFCEntities.IfcConversionBasedUnit)) Then
            MergeConversionBasedUnitRow(s3, s, trx, rx, C, m)
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            MergeAssociatedRow(s3, s, trx, rx, C, m)
        ElseIf trx.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            MergeRelatedRow(s3, s, trx, rx, C, m)
        End If
    End Sub

    ''' <summary>
    ''' The length, area and volume scopes are merged in this fixed order before the final call.
    ''' </summary>
    Private Sub MergeSIUnitRow(ByVal source As Table, ByVal s As Row, ByVal rxTable As Table, ByVal rXi As Row, ByVal C As Boolean, ByVal m As Model)
        'Go through all unit scopes and put them in the resulting table
        MergeUnitScope(source, s, rxTable, rXi, Libraries.IFC2x3.Identities.Extent, Libraries.IFC2x3.Identities.LengthScope, C, m)
        MergeUnitScope(source, s, rxTable, rXi, Libraries.IFC2x3.Identities.Extent, Libraries.IFC2x3.Identities.AreaScope, C, m)
        MergeUnitScope(source, s, rxTable, rXi, Libraries.IFC2x3.Identities.Extent, Libraries.IFC2x3.Identities.VolumeScope, C, m)
        MergeUnitScope(source, s, rxTable, rXi, "", "", C, m)
    End Sub

#End Region

End Class
