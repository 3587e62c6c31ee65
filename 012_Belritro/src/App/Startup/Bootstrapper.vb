' Builds one Table per entry of a table-type map for a model, keyed the same as the input, by
' passing each key, the model and its TableType to CreateTable.
Imports Belritro
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Global.App.Startup

Partial Friend Class Bootstrapper

    Friend Shared Function CreateTables(ByVal model As Model, ByVal tableTypes As Dictionary(Of String, TableType)) As Dictionary(Of String, Table)

        ' With no model, CreateTable runs once with all-Nothing arguments and the caller gets
        ' Nothing, not an empty dictionary.
        If model Is Nothing Then
            CreateTable(Nothing, Nothing, Nothing)
            Return Nothing
        End If

        Dim result As New Dictionary(Of String, Table)
        For Each tableTypeRecord As KeyValuePair(Of String, TableType) In tableTypes
            result.Add(tableTypeRecord.Key, CreateTable(tableTypeRecord.Key, model, tableTypeRecord.Value))
        Next tableTypeRecord

        Return result

    End Function

End Class

End Namespace
