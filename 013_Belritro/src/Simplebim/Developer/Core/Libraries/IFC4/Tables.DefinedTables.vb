' Creates the model's tables and returns them keyed by table name. AddTables hands the
' name-to-TableType map to AddDefinedTables, which creates one table per entry through AddTable
' and, on request, appends the tables returned by Ifc2x3Merge.MergeIfc2x3Tables. AddTables then
' records the application version in the model metadata, reports the elapsed time, and finally
' adds a full-access object distributions table with fourteen Mixed columns. When the model is
' Nothing, both methods still call down the chain with null arguments and return Nothing, so
' callers must handle a Nothing result.
Imports System.Diagnostics.CodeAnalysis
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Identities
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Tables

#Region "Methods - Table Addition"

    ''' <summary>
    ''' Add tables to the model
    ''' Optionally includes deleted Ifc2x3 tables
    ''' </summary>
    ''' <param name="model">The Data Model to add tables to</param>
    <SuppressMessage("Style", "IDE0079:Remove unnecessary suppression", Justification:="<Pending>")>
    <SuppressMessage("Performance", "CA1866:Use char overload", Justification:="<Pending>")>
    <SuppressMessage("Performance", "CA1847:Use char literal for a single character lookup", Justification:="<Pending>")>
    <SuppressMessage("Performance", "CA1865:Use 'string.EndsWith(char)' overload", Justification:="<Pending>")>
    Public Shared Function AddTables(
        model As Model,
        tableTypes As Dictionary(Of String, TableType),
        includeDeletedIfc2X3Tables As Boolean
    ) As Dictionary(Of String, DataCube.DataModel.Table)

        'Check model
        If model Is Nothing Then
            AddDefinedTables(Nothing, tableTypes, True)
            ' Nothing is returned here instead of an empty dictionary, so callers cannot iterate
            ' the result without a null check.
            Return Nothing
        End If

        'Add tables
        Dim stop_watch As New Stopwatch
        ' Timing starts before table creation and is reported before the object distributions
        ' table is built, so the logged time leaves that table out.
        stop_watch.Start()

        'Adds all defined tables
        Dim added_tables As Dictionary(Of String, DataCube.DataModel.Table) = AddDefinedTables(model, tableTypes, includeDeletedIfc2X3Tables)

        'Set metadata - identifying loaded version
        model.Metadata.SetItem(Tables_Metadata.FILE_APPLICATION_VERSION, Application.Version.RawVersion)

        'Set metadata information for Ifc2X3 tables
        If includeDeletedIfc2X3Tables = True Then
            ' The Ifc2x3 version entry is written only when the Ifc2x3 tables were merged, so its
            ' presence marks that this model includes them.
            model.Metadata.SetItem(Tables_Metadata.FILE_APPLICATION_VERSION_IFC2X3_TABLES, Application.Version.RawVersion)
        End If

        'Output
        Application.ReportInformation($"Completed adding tables ({stop_watch.Elapsed})")

        'New Table - Object Distributions
        Dim identity_object_distribution As SemanticIdentity = DC.Identities.GetIdentity(TABLE_NAME__OBJECT_DISTRIBUTIONS, model)
        ' The table is always FullAccess, whatever tableTypes holds for this name.
        Dim table_object_distributions As DataCube.DataModel.Table = model.Tables.Add(identity_object_distribution, TableType.FullAccess)
        ' Dictionary.Add throws on an existing key, so this fails if AddDefinedTables already
        ' returned a table under the same name.
        added_tables.Add(TABLE_NAME__OBJECT_DISTRIBUTIONS, table_object_distributions)

        'Columns
        Dim identity As SemanticIdentity

        ' Each column identity is resolved from the model by name, and one variable is reused for
        ' every column in turn.
        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___GUID_OBJECT__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___GUID_OBJECT_DISTRIBUTION__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___GUID_DISTRIBUTION__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___FROM_REFERENCE_POINT_UNIT__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___DISTRIBUTION_NAME__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___GEOMETRY_ID__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___VOLUME_UNIT__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___VOXEL_VOLUME_UNIT__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___VOXEL_VOLUME__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___LENGTH_UNIT__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___ANGLE_UNIT__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___AREA_UNIT__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___IS_COORDINATION_VOLUME__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed)

        ' Only this column is given AggregationType.Unique; the thirteen columns above are added
        ' without an aggregation type.
        identity = DC.Identities.GetIdentity(TABLE_COLUMN_NAME___MIN_MAX_SUMMARY_STATISTIC__TABLE, model)
        table_object_distributions.Columns.Add(identity, ColumnType.Mixed, AggregationType.Unique)

        'Finished
        Return added_tables
    End Function


    ''' <summary>
    ''' Add tables to the model's <see cref="Model.Tables"/>
    ''' </summary>
    ''' <param name="model">The Data Model to add tables to</param>
    ''' <param name="tableTypes">Values defining the <see cref="TableType"/> of each table in <paramref name="model"/></param>
    ''' <returns>Added tables indexed by table name</returns>
    <SuppressMessage("Style", "IDE0079:Remove unnecessary suppression", Justification:="<Pending>")>
    <SuppressMessage("Performance", "CA1866:Use char overload", Justification:="<Pending>")>
    <SuppressMessage("Performance", "CA1847:Use char literal for a single character lookup", Justification:="<Pending>")>
    <SuppressMessage("Performance", "CA1865:Use 'string.EndsWith(char)' overload", Justification:="<Pending>")>
    Private Shared Function AddDefinedTables(
        model As Model,
        tableTypes As Dictionary(Of String, TableType),
        includeDeletedIfc2X3Tables As Boolean
    ) As Dictionary(Of String, DataCube.DataModel.Table)

        'Check model
        If model Is Nothing Then
            ' The null model is passed on to AddTable together with a null name, and the
            ' FullAccess type is ignored by the early return.
            AddTable(Nothing, Nothing, TableType.FullAccess)
            Return Nothing
        End If

        'Set default result
        Dim result As New Dictionary(Of String, DataCube.DataModel.Table)

        'Add tables
        For Each table As KeyValuePair(Of String, TableType) In tableTypes

            'Add table
            Dim added_table As DataCube.DataModel.Table = AddTable(table.Key, model, table.Value)

            'Added table
            If added_table IsNot Nothing Then
                ' Entries for which AddTable returns Nothing are skipped, so the result can be
                ' smaller than tableTypes; for example, five entries with one Nothing give four
                ' tables.
                result.Add(table.Key, added_table)
            End If

        Next

        'Merge Ifc2x3 tables
        If includeDeletedIfc2X3Tables = True Then
            ' The same tableTypes map is handed to the merge, and this runs only after every
            ' defined table exists in the model.
            Dim ifc2x3Tables As Dictionary(Of String, DataCube.DataModel.Table) = Ifc2x3Merge.MergeIfc2x3Tables(model, tableTypes)

            'Add merged tables
            For Each table As KeyValuePair(Of String, DataCube.DataModel.Table) In ifc2x3Tables
                ' Merged tables are added under their own keys, and Dictionary.Add throws if one
                ' matches a name already added by the loop above.
                result.Add(table.Key, table.Value)
            Next

        End If

        'Finished
        Return result
    End Function

#End Region

End Class
End Namespace
