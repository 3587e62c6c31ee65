Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Units

' Members of FlattenHelper that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
Public Class FlattenHelper

    ''' <summary>
    ''' Creates the flat column whose kind matches columnTypeName, compared against the ColumnType
    ''' member names. A name that matches none of the cases adds no column and raises no error.
    ''' </summary>
    Friend Shared Sub CreateColumn(ByVal flatTable As Table, ByVal Identity As SemanticIdentity, ByVal columnTypeName As String, ByVal unitType As UnitType)

        'add the column to the flat table
        Select Case columnTypeName
            Case NameOf(ColumnType.Color)
                flatTable.Columns.Add(Identity, ColumnType.Color)

            Case NameOf(ColumnType.Date)
                flatTable.Columns.Add(Identity, ColumnType.Date)

            Case NameOf(ColumnType.Enum)
                flatTable.Columns.Add(Identity, ColumnType.Enum)

            Case NameOf(ColumnType.Integer)
                flatTable.Columns.Add(Identity, ColumnType.Integer)

            Case NameOf(ColumnType.MeasureValue)
                ' Only measure columns use unitType, and they are always summed when aggregated.
                ' The other kinds ignore unitType.
                flatTable.Columns.Add(Identity, unitType, AggregationType.Sum)

            Case NameOf(ColumnType.Reference)
                flatTable.Columns.Add(Identity, ColumnType.Reference)

            Case NameOf(ColumnType.String)
                flatTable.Columns.Add(Identity, ColumnType.String)

        End Select
    End Sub


    ''' <summary>
    ''' Checks if the source table has a column with the specified semantic identity. If so, adds the column to the flat table.
    ''' </summary>
    ''' <param name="flatModel">The target model (that contains the flattened result).</param>
    ''' <param name="originTable">The source table.</param>
    ''' <param name="flatTable">The target table (contains flattened results).</param>
    ''' <param name="schema">The IFC schema related to the dataset.</param>
    ''' <param name="layerName">The name of the payload layer.</param>
    ''' <param name="unitType">The unit type (for measures).</param>
    Friend Shared Sub CheckAndCreateColumnForIdentity(ByVal flatModel As Model, ByVal originTable As Table, ByVal flatTable As Table, ByVal schema As String, ByVal ifcClass As String, ByVal definitionName As String, ByVal layerName As String, ByVal columnType As String, ByVal unitType As UnitType)

        'check if the original table has a property column with the specified layer and property name
        Dim ident As SemanticIdentity
        Dim typeIdent As SemanticIdentity

        'property
        ident = Identities.GetFlatPropertySingleValueIdentity(schema, ifcClass, definitionName, layerName, columnType, flatModel.Cube)

        ' The element's own property takes precedence. The type property column is created only
        ' when the element has none, so at most one of the two columns is added.
        If originTable.Columns.Contains(ident.Key) = True Then
            CreateColumn(flatTable, ident, columnType, unitType)
        Else
            'type property
            typeIdent = Identities.GetFlatPropertySingleValueIdentityForType(schema, ifcClass, definitionName, layerName, columnType, flatModel.Cube)

            If originTable.Columns.Contains(typeIdent.Key) = True Then
                CreateColumn(flatTable, typeIdent, columnType, unitType)
            End If
        End If
    End Sub


    ' Two branches of TransferCellValue's Select Case realColumn.ColumnType, for column kinds (Color, Enum) that
    ' this cube's ColumnType does not have, so that no column of the built cube reaches them.
    Friend Shared Sub TransferCellValue(ByVal realColumn As ColumnBase, ByVal flatTable As Table, ByVal flatIdentity As SemanticIdentity)
        Dim flatColumn As ColumnBase
            Select Case realColumn.ColumnType
                Case ColumnType.Color
                    flatColumn = flatTable.Columns.Add(flatIdentity, ColumnType.Color, realColumn.AggregationType)
                Case ColumnType.Enum
                    flatColumn = flatTable.Columns.Add(flatIdentity, ColumnType.Enum, realColumn.AggregationType)
            End Select
    End Sub

End Class
End Namespace
