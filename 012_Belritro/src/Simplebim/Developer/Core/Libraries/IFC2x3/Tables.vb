' Builds the IFC2x3 data-model tables by delegating to DC.Tables, then appends an extra public
' table keyed "RelationsTest" to the returned dictionary. GetTableTypeDictionary and AddTable pass
' straight through. AddTables times the DC call, reports the elapsed time, then builds the extra
' table and its columns.
Namespace Simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Tables

    ''' <summary>
    ''' The private constructor stops callers from creating instances, since the members here are
    ''' Shared.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Shared Function GetTableTypeDictionary(ByVal defaultTableType As DataCube.DataModel.TableType) As Dictionary(Of String, DataCube.DataModel.TableType)
        Return DC.Tables.GetTableTypeDictionary(defaultTableType)
    End Function


    Public Shared Function AddTables(ByVal model As DataCube.DataModel.Model, ByVal tableTypes As Dictionary(Of String, DataCube.DataModel.TableType)) As Dictionary(Of String, DataCube.DataModel.Table)
        ' A missing model is still forwarded to DC.Tables.AddTables with both arguments Nothing,
        ' and the caller gets Nothing instead of a dictionary.
        If model Is Nothing Then
            DC.Tables.AddTables(Nothing, Nothing)
            Return Nothing
        End If

        ' The stopwatch times only the DC.Tables.AddTables call, because its elapsed time is
        ' reported before the extra table is built.
        Dim sw As New Stopwatch
        sw.Start()

        'Create Tables in the data model
        '===============================
        Dim tables As Dictionary(Of String, DataCube.DataModel.Table) = DC.Tables.AddTables(model, tableTypes)

        'Store setup information
        '=======================
        Application.ReportInformation(String.Format(My.Resources.ZtxToolInformation_4, sw.Elapsed.ToString))

        Dim identity As DataCube.Identification.SemanticIdentity = DC.Identities.GetIdentity("RelationsTest", model)
        Dim table As DataCube.DataModel.Table = model.Tables.Add(identity, DataCube.DataModel.TableType.PublicTable)
        ' Dictionary.Add throws if the DC result already holds a "RelationsTest" key.
        tables.Add("RelationsTest", table)
        identity = DC.Identities.GetIdentity("Id", model)
        ' Each column comes from an identity resolved against the same model, and the numeric
        ' argument is passed unchanged to Columns.Add.
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("RelationType", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("IDRelatedProject", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("IDRelatedStory", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("IDRelatingObjectType", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("IDRelatingMaterialStack", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("IDRelatedObjectsObjectPlacement", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("IDRelatedObjectRepresentation", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("IDRelatedRelAggregatesGroup", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("IDRelatedObjectsSpatialContainer", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("IDRelatedAnnotations", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("AddUpTypeCount", model)
        table.Columns.Add(identity, 6)
        identity = DC.Identities.GetIdentity("AddUpType", model)
        table.Columns.Add(identity, 4)
        identity = DC.Identities.GetIdentity("Points", model)
        ' Points is the only column given an aggregation type (Count) and a ListType.
        table.Columns.Add(identity, 7, DataCube.AggregationType.Count).ListType = 3


        Return tables
    End Function

    Public Shared Function AddTable(ByVal table As String, ByVal model As DataCube.DataModel.Model, Optional ByVal tableType As DataCube.DataModel.TableType = DataCube.DataModel.TableType.PublicTable) As DataCube.DataModel.Table
        ' When tableType is omitted, it defaults to PublicTable.
        Return DC.Tables.AddTable(table, model, tableType)
    End Function

End Class
End Namespace
