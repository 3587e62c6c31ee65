' Sets up DataCube tables for an IFC2x3 model through shared methods, which hand most of the work
' to Bootstrapper. AddTables has Bootstrapper build the model's tables from a name-to-table-type
' map. It then adds one more master table under the key "Table", with a fixed set of attribute
' columns. GetTableTypeDictionary supplies a map of that shape from a default table type, and
' AddTable builds a single named table.
#Region "Imports"

Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports DC = Belritro.simplebim.Developer.Core.Libraries.DC
Imports App.Startup

#End Region 'Imports

Namespace simplebim.Developer.Core.Libraries.IFC2x3

  Partial Public Class Tables

#Region "Constructors"

    ''' <summary>
    ''' Being private, this constructor lets only code inside the class create an instance, so
    ''' callers use the shared methods.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region 'Constructors

#Region "Methods"

#Region "Shared"

#Region "GetTableTypeDictionary"

    ''' <summary>
    ''' The map comes straight from Bootstrapper.CreateNameMap; the given type is passed on as its
    ''' default.
    ''' </summary>
    Public Shared Function GetTableTypeDictionary(ByVal defaultTableType As TableType) As Dictionary(Of String, TableType)

      Return Bootstrapper.CreateNameMap(defaultTableType)

    End Function

#End Region 'GetTableTypeDictionary

#Region "AddTables"

    Public Shared Function AddTables(ByVal model As Model,
                                     ByVal tableTypes As Dictionary(Of String, TableType)) As Dictionary(Of String, Table)

      ' With no model, Bootstrapper still gets a CreateTables call with null arguments, and the
      ' caller gets Nothing instead of a dictionary.
      If model Is Nothing Then
        Bootstrapper.CreateTables(Nothing, Nothing)
        Return Nothing
      End If

      ' The timing covers only the Bootstrapper build, since the report is written before the
      ' extra table below is added.
      Dim counter As New Stopwatch
      counter.Start()

      Dim result = Bootstrapper.CreateTables(model, tableTypes)

      Application.ReportInformation(String.Format("Built DataCube tables in {0}", counter.Elapsed))

      Dim identity = DC.Identities.GetIdentity("Table",
                                               model)
      Dim table = model.Tables.Add(identity,
                                   TableType.Master)
      ' Dictionary.Add throws ArgumentException if the result already holds the key "Table", so
      ' the generated tables must not use that name.
      result.Add("Table",
                 table)

      ' Each column identity is looked up by name for this model, and columns are added in the
      ' order listed here.
      identity = DC.Identities.GetIdentity("Object",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("GlobalId",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("Name",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("LongName",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("Description",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("ObjectType",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("Tag",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("ElementType",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("ApplicableOccurrence",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("HasPropertySets",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("PredefinedType",
                                           model)
      table.Columns.Add(identity,
                        Columns.ColumnType.String)

      identity = DC.Identities.GetIdentity("ReferencePath",
                                           model)
      ' Unlike the string columns above, this one holds Double values.
      table.Columns.Add(identity,
                        Columns.ColumnType.Double)

      identity = DC.Identities.GetIdentity("ClassReference",
                                           model)
      ' The Reference column uses DISTINCTCOUNT as its aggregation; no aggregation is given for
      ' the other columns.
      table.Columns.Add(identity,
                        Columns.ColumnType.Reference,
                        AggregationType.DISTINCTCOUNT)

      Return result

    End Function

#End Region 'AddTables

#Region "AddTable"

    Public Shared Function AddTable(ByVal table As String,
                                    ByVal model As Model,
                                    Optional ByVal tableType As TableType = TableType.Master) As Table

      ' Any table type left unspecified defaults to Master before the call is passed to
      ' Bootstrapper.
      Return Bootstrapper.CreateTable(table,
                                      model,
                                      tableType)

    End Function

#End Region

#End Region 'Shared

#End Region 'Methods

  End Class

End Namespace
