' Adds one string column per model unit to the IfcProject table, fills each project row with that
' unit's symbol, and copies the units onto the model's global unit settings. CreateMeasureColumns
' drives the work in two phases over the same unit dictionary: columns and cells first, then the
' model unit properties. CreateMeasureColumn creates and classifies a single column, and returns
' Nothing when a column with that identity is already present. The unit collection lives in
' m_UnitRelationships between the two phases.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Progress

Partial Public NotInheritable Class FlatLayer
    Implements ILayerModule, IWithProgressReporting, IWithModuleConfiguration

    ''' <summary>
    ''' Units keyed by unit type, as returned by GetUnits. It is replaced with an empty dictionary
    ''' at the start of every CreateMeasureColumns call, so it stays empty when the model has no
    ''' IfcProject table.
    ''' </summary>
    Private m_UnitRelationships As Dictionary(Of Units.UnitType, Units.UnitDefinitionBase)

#Region "Layer coordination"

    Private Sub CreateMeasureColumns(ByVal m As Model)
        Dim ISDB As Table                   'IfcProject table
        Dim UID As KeyValuePair(Of Units.UnitType, Units.UnitDefinitionBase)
        Dim u2 As KeyValuePair(Of Units.UnitType, Units.UnitDefinitionBase)
        Dim r As Row
        Dim c As Columns.StringColumn
        'Initialize the unit collection
        m_UnitRelationships = New Dictionary(Of Units.UnitType, Units.UnitDefinitionBase)

        ' When this lookup gives Nothing, the column phase is skipped and the unit loop below runs
        ' over an empty dictionary, leaving m.Units unchanged.
        ISDB = m.Tables(Libraries.IFC2x3.Identities.GetEntityIdentityKey("IfcProject"))
        ' The unit collection is fetched again for every project row, and each fetch replaces the
        ' field.
        If Not ISDB Is Nothing Then
            'Read all units relevant for attributes 
            For Each r In ISDB.Rows
                'Get unit collection
                m_UnitRelationships = Libraries.IFC2x3.Functions.GetUnits(m)
                'For all units
                For Each u2 In m_UnitRelationships
                    'Get the measure column
                    c = CreateMeasureColumn(ISDB, u2.Value.UnitType, m)
                    ' The result is Nothing when the column key already exists, for example on a
                    ' second project row whose column was made for the first row. Such a unit gets
                    ' no cell in that row.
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
                ' The first matching type test wins. A unit whose type is not in this chain is not
                ' copied to m.Units.
                m.Units.LengthUnit = CType(UID.Value, Units.LengthUnit)
            ElseIf TypeOf UID.Value Is Units.AreaUnit Then
                m.Units.AreaUnit = CType(UID.Value, Units.AreaUnit)
            ElseIf TypeOf UID.Value Is Units.VolumeUnit Then
                m.Units.VolumeUnit = CType(UID.Value, Units.VolumeUnit)
            ElseIf TypeOf UID.Value Is Units.MassUnit Then
                m.Units.MassUnit = CType(UID.Value, Units.MassUnit)
            ElseIf TypeOf UID.Value Is Units.AngleUnit Then
                m.Units.AngleUnit = CType(UID.Value, Units.AngleUnit)
            ElseIf (TypeOf UID.Value Is Units.PowerUnit) Then
                m.Units.PowerUnit = CType(UID.Value, Units.PowerUnit)
            ElseIf (TypeOf UID.Value Is Units.TimeUnit) Then
                m.Units.TimeUnit = CType(UID.Value, Units.TimeUnit)
            ElseIf (TypeOf UID.Value Is Units.CountUnit) Then
                m.Units.CountUnit = CType(UID.Value, Units.CountUnit)
            ElseIf (TypeOf UID.Value Is Units.TemperatureUnit) Then
                m.Units.TemperatureUnit = CType(UID.Value, Units.TemperatureUnit)
            ElseIf (TypeOf UID.Value Is Units.LinearVelocityUnit) Then
                m.Units.LinearVelocityUnit = CType(UID.Value, Units.LinearVelocityUnit)
            ElseIf (TypeOf UID.Value Is Units.VolumetricFlowrateUnit) Then
                m.Units.VolumetricFlowrateUnit = CType(UID.Value, Units.VolumetricFlowrateUnit)
            ElseIf (TypeOf UID.Value Is Units.ThermalTransmittanceUnit) Then
                m.Units.ThermalTransmittanceUnit = CType(UID.Value, Units.ThermalTransmittanceUnit)
            ElseIf (TypeOf UID.Value Is Units.PressureUnit) Then
                m.Units.PressureUnit = CType(UID.Value, Units.PressureUnit)
            ElseIf (TypeOf UID.Value Is Units.SoundPressureUnit) Then
                m.Units.SoundPressureUnit = CType(UID.Value, Units.SoundPressureUnit)
            ElseIf (TypeOf UID.Value Is Units.ForceUnit) Then
                m.Units.ForceUnit = CType(UID.Value, Units.ForceUnit)
            ElseIf (TypeOf UID.Value Is Units.ElectricCurrentUnit) Then
                m.Units.ElectricCurrentUnit = CType(UID.Value, Units.ElectricCurrentUnit)
            End If
        Next

    End Sub
    Private Function CreateMeasureColumn(ByVal o As Table, ByVal x As Units.UnitType, ByVal y As Model) As Columns.StringColumn
        Dim SI As SemanticIdentity
        Dim MCOL As Columns.StringColumn = Nothing

        ' The identity is derived from the unit type and the model, so two units that map to the
        ' same key collide in the check below.
        SI = Libraries.IFC2x3.Identities.GetFlatUnitIdentity(x, y)
        'Test if the column already exists
        If o.Columns.Contains(SI.Key) Then
            ' On a collision no column is added and MCOL stays Nothing, which tells the caller to
            ' skip the cell.
            Application.ReportWarning(String.Format("Attribute {0} not modeled in site database because of double use of same IFC measure.", x))
        Else
            'Add a new column for the unit type
            MCOL = CType(o.Columns.Add(SI, Columns.ColumnType.String), Columns.StringColumn)
            ' Classify is applied before the two flat-scope classifications are appended, so the
            ' column is tagged as both a property and an attribute.
            Classify(MCOL)
            MCOL.Classifications.Add(Libraries.DC.Classifications.GetClassificationIdentity(FlatDataScope.classProperty, y))
            MCOL.Classifications.Add(Libraries.DC.Classifications.GetClassificationIdentity(FlatDataScope.classAttribute, y))
        End If
        ' Returns either the new column or Nothing after a collision.
        Return MCOL
    End Function


#End Region

End Class
