' Flattens IFC-style data: Translate_Row inspects the table of row t and picks one handler, and
' each handler copies a fixed list of property-set values from t into row s, adding flat columns
' to s's table the first time they are needed. Translate_IFC_Properties does the work for each
' property. It creates a typed column keyed by s's table name, the property set and the property,
' and fills a cell only while s has no valid value there. Layer-set rows also walk their
' referenced material rows into the same s. Ensure_MetricTable separately adds a classified string
' column for a unit type.
Imports Belritro.Lorrevan.Developer.Core.Application
Imports Belritro.Lorrevan.Developer.Core.DataCube
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification
Imports Belritro.Lorrevan.Developer.Core.DataCube.Layers
Imports Belritro.Lorrevan.Developer.Core.Libraries.DC
Imports Belritro.Lorrevan.Developer.Core.Libraries.IFC4
Imports Belritro.Lorrevan.Developer.Core.Progress
Imports Belritro.Lorrevan.Developer.Core.Units

Namespace Lorrevan.Developer.Core.Modules.IFC4Layers

Partial Public NotInheritable Class IFCFlatLayer
    Implements ILayerModule,IWithProgressReporting,IWithModuleConfiguration

#Region "Layer related modules"


    ''' <summary>
    ''' Adds the string column for unit u to t, names it and tags it with two classifications, but
    ''' only when t lacks that identity's key. It returns the new column, or Nothing when the column
    ''' already existed, so the result cannot be used to reach an existing column.
    ''' </summary>
    Private Function Ensure_MetricTable(t As Table, u As UnitType, m As Model) As StringColumn
        Dim ic As StringColumn = Nothing
        Dim icid As SemanticIdentity

        icid = GetFlatUnitIdentity(u, m.Cube)
        If Not t.Columns.Contains(icid.Key) Then
            ic = CType(t.Columns.Add(icid, ColumnType.String), StringColumn)
            NameColumn(ic)
            ic.Classifications.Add(GetClassificationIdentity("6.2", m))
            ic.Classifications.Add(GetClassificationIdentity("5.1", m))
        End If

        Return ic
    End Function

#End Region


    ''' <summary>
    ''' Values flow from t into s: t's table decides the handler, and s's table receives any new
    ''' columns. The checks below run in a fixed order and the first match handles the row, so a
    ''' table carrying several of these identities is handled only by the earliest one.
    ''' </summary>
    Private Sub Translate_Row(s As Row, t As Row, ByVal ShowOrigionalMeasure As Boolean, m As Model)

        Dim st, tt As Table
        Dim sc As Cell
        Dim scol As ColumnBase
        Dim SHV As String
        Dim SNC As ColumnBase = Nothing

        st = s.Table
        tt = t.Table

        ' SHV holds the gross plan area text from t. It is empty text when t's table has no such
        ' column, the null-layer text when the cell is not valid, and otherwise the cell's string.
        ' Only the entity and space handlers receive it.
        scol = Get_Column_By_Name(tt.Columns, _GROSS_PLAN_AREA)

        If scol Is Nothing Then
            SHV = ""
        Else
            sc = t.Cells(scol.Key)

            If sc.Status <> CellStatus.Valid Then
                SHV = _DB_NULL_LAYER_TEXT
            Else
                SHV = CType(sc.Value, StringValue).Value
            End If
        End If

        If tt.Identities.Contains(_IFC_ENTITY) Then
            Translate_IFC_Entity(st, s, tt, t, SHV, ShowOrigionalMeasure, m)
            Exit Sub
        End If

        ' Layer sets are matched by classification rather than identity. After the layer set
        ' itself, each row referenced by its material cell is translated into the same s with
        ' standard properties shown, so material values land beside the layer-set values.
        If (tt.Classifications.Contains(GetInheritanceHierarchyKey("5.5"))) Then

            Translate_LayerSet(s, t, m)

            If tt.TryGetColumn(_MATERIAL_NAME, SNC) Then

                Dim NC As Cell = t.Cells(SNC.Key)

                ' An invalid material cell ends the layer-set case without visiting any material
                ' rows.
                If Not (NC.Status = CellStatus.Valid) Then
                    Exit Sub
                End If

                Dim SNCLV As ReferenceValueList = CType(NC.Value, ReferenceValueList)

                For Each sncrow As Row In SNCLV.Rows(m)
                    Translate_Row(s, sncrow, True, m)
                Next
            End If

            Exit Sub
        End If

        If tt.Identities.Contains(_CONCEPTUAL_SPACE_IDENTIFICATION) Then
            Translate_IFC_Spaces(st, s, tt, t, SHV, ShowOrigionalMeasure, m)
            Exit Sub
        End If

        If tt.Identities.Contains(_CONCEPTUAL_FACILITY_IDENTIDICATION) Then
            Translate_IFC_Project(st, s, tt, t, ShowOrigionalMeasure, m)
            Exit Sub
        End If

        If tt.Identities.Contains(_CONCEPTUAL_REL_AGGREGATION) Then
            Translate_IFC_Relationship(st, s, tt, t, ShowOrigionalMeasure, m)
            Exit Sub
        End If

        If tt.Identities.Contains(_CN_ELEMENT_ASSEMBLY) Then
            Translate_Component_List(st, s, tt, t, ShowOrigionalMeasure, m)
            Exit Sub
        End If

        If tt.Identities.Contains(_TYPE_ROOT_ELEMENT) Then
            Translate_Type_Root_Row(st, s, tt, t, ShowOrigionalMeasure, m)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Copies four project property-set values; supporting another property means adding a call
    ''' with its constant here.
    ''' </summary>
    Private Sub Translate_IFC_Project(st As Table, sr As Row, tt As Table, tr As Row, showStandardProps As Boolean, m As Model)
        Translate_IFC_Properties(st, sr, tt, tr, _PROJECT_PSET, _PROJECT_PROPERTY_1, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _PROJECT_PSET, _PROJECT_PROPERTY_2, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _PROJECT_PSET, _PROJECT_PROPERTY_3, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _PROJECT_PSET, _PROJECT_PROPERTY_4, showStandardProps, m)
    End Sub

    Private Sub Translate_IFC_Relationship(st As Table, sr As Row, tt As Table, tr As Row, showStandardProps As Boolean, m As Model)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_1, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_2, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_3, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_4, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_5, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_6, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_7, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_8, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_9, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _RELATIONSHIP_PSET, _RELATIONSHIP_PROPERTY_10, showStandardProps, m)
    End Sub

    ''' <summary>
    ''' Reuses _PROJECT_PROPERTY_4 under the component-list property set, so its flat key differs
    ''' from the one the project handler produces.
    ''' </summary>
    Private Sub Translate_Component_List(st As Table, sr As Row, tt As Table, tr As Row, showStandardProps As Boolean, m As Model)
        Translate_IFC_Properties(st, sr, tt, tr, _COMPONENT_LIST_PSET, _COMPONENT_LIST_PROPERTY_1, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _COMPONENT_LIST_PSET, _PROJECT_PROPERTY_4, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _COMPONENT_LIST_PSET, _COMPONENT_LIST_PROPERTY_2, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _COMPONENT_LIST_PSET, _COMPONENT_LIST_PROPERTY_3, showStandardProps, m)
    End Sub

    ''' <summary>
    ''' Shares relationship properties 1, 2 and 5 with Translate_IFC_Relationship but files them
    ''' under the type-root property set, giving them separate flat columns.
    ''' </summary>
    Private Sub Translate_Type_Root_Row(st As Table, sr As Row, tt As Table, tr As Row, showStandardProps As Boolean, m As Model)
        Translate_IFC_Properties(st, sr, tt, tr, _TYPE_ROOT_PSET, _RELATIONSHIP_PROPERTY_1, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _TYPE_ROOT_PSET, _RELATIONSHIP_PROPERTY_2, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _TYPE_ROOT_PSET, _RELATIONSHIP_PROPERTY_5, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _TYPE_ROOT_PSET, _TYPE_ROOT_PROPERTY_1, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _TYPE_ROOT_PSET, _TYPE_ROOT_PROPERTY_2, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _TYPE_ROOT_PSET, _TYPE_ROOT_PROPERTY_3, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _TYPE_ROOT_PSET, _TYPE_ROOT_PROPERTY_4, showStandardProps, m)
        Translate_IFC_Properties(st, sr, tt, tr, _TYPE_ROOT_PSET, _TYPE_ROOT_PROPERTY_5, showStandardProps, m)
    End Sub

    ''' <summary>
    ''' Reads one property from row tr and writes it into row sr. The flat key includes sr's table
    ''' name, so the same property arriving from different tables gets separate columns.
    ''' </summary>
    Private Sub Translate_IFC_Properties(st As Table, sr As Row, tt As Table, tr As Row, psetName As String, propName As String, showStandardProps As Boolean, m As Model)
        Dim key As String
        Dim icid As SemanticIdentity
        Dim scol As ColumnBase
        Dim sc As Cell
        Dim val As CellValueBase
        Dim ct As ColumnType
        Dim at As AggregationType
        Dim typeName, columnTypeName As String
        Dim ncol As ColumnBase

        key = GetFlatSpecialPropertySetIdentityKey(st.Name, psetName, propName)
        ' The column on tt is found by the non-flat key for the same property set and property.
        scol = tt.Columns(GetSpecialPropertySetIdentityKey(psetName, propName))

        sc = tr.Cells(scol.Key)
        typeName = sc.TypeName
        columnTypeName = scol.ColumnType.ToString()
        val = sc.Value

        ' The flat column is created once per sr table and typed from the first value seen; the
        ' cell's type name and the source column type become part of its identity.
        If Not st.Columns.Contains(key) Then

            If showStandardProps Then
                icid = GetFlatSpecialPropertySetIdentity(st.Name, psetName, propName, typeName, columnTypeName, m.Cube)
            Else
                icid = GetFlatSpecialPropertySetIdentity(st.Name, psetName, propName, typeName, columnTypeName, m.Cube)
            End If

            ct = ColumnType.Unknown
            at = AggregationType.None

            ' Only string, double and integer values produce a column, each with default
            ' aggregation. Any other value type leaves ct Unknown, no column is added, and nothing
            ' is written unless the column already exists.
            If TypeOf val Is StringValue Then
                ct = ColumnType.String
                at = AggregationType.Default
            ElseIf TypeOf val Is DoubleValue Then
                ct = ColumnType.Double
                at = AggregationType.Default
            ElseIf TypeOf val Is IntegerValue Then
                ct = ColumnType.Integer
                at = AggregationType.Default
            End If

            If ct <> ColumnType.Unknown And at <> AggregationType.None Then
                ncol = st.Columns.Add(icid, ct, at)
                NameColumn(ncol)
            End If
        End If

        ncol = st.Columns(key)

        ' A valid cell already in sr is kept, so the first value written wins. For example, if two
        ' material rows of one layer set both carry the property, only the first one visited
        ' reaches sr.
        If ncol Is Nothing OrElse sr.Cells(ncol.Key).Status = CellStatus.Valid Then
            Exit Sub
        End If

        sr.Cells.Add(ncol.Key, val)
    End Sub

End Class

End Namespace
