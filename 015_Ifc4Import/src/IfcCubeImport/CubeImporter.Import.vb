Imports Belritro.GeometryServices
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex

Namespace IfcCubeImport
Partial Friend Class CubeImporter

    ''' <summary>
    ''' The import IFCCubifier.Cubify starts on the model opened in Prepare: sets the fields the
    ''' steps read, reads the instances into rows (ProcessRows), then adds the identity columns.
    ''' The version-specific flags are the source keys of the tables that keep accepting incoming
    ''' references (ProcessRows reads them as _excludedTables).
    ''' </summary>
    Friend Sub ImportModel(ByVal model As Model, ByVal options As GeometryImportOptions, ByVal modelHandle As Long, ByVal fileName As String, ByVal tableType As TableType, ByVal versionSpecific As Dictionary(Of String, Boolean))
        _model = model
        _options = options
        _modelHandle = modelHandle
        _excludedTableKeys = New HashSet(Of TableKey)
        _excludedTableNames = New HashSet(Of String)
        _excludedEntityHandles = New HashSet(Of Long)
        _excludedTables = versionSpecific
        _tablesByHandle = New Dictionary(Of Long, Table)
        _columnHandles = New Dictionary(Of ColumnBase, Long)
        _hasReferenceFlags = New Dictionary(Of Long, Boolean)
        _classifiedEntityFlags = New Dictionary(Of Long, Boolean)

        ' The references ProcessRows collects go to the first row of the table holding its
        ' reference column.
        Dim referenceRow As Row = Nothing
        For Each t As Table In model.Tables
            If referenceRow Is Nothing AndAlso t.Columns.Contains(FeatureFlags.StringLookup.GetString(37352)) Then
                For Each r As Row In t.Rows
                    referenceRow = r
                    Exit For
                Next
            End If
        Next

        ProcessRows(Nothing, referenceRow)
        AddIdentityColumns(model)
    End Sub

End Class
End Namespace
