' Moves component references from nested element rows onto an enclosing aggregate row, then
' disposes those element rows, as a template module applied to a model view. ApplyTemplate first
' caches the layer-view tables, the model elements table and the classification key, because the
' table filters ObjectToMigrateIntoModel and ObjectOutsideIntoIFC read those fields.
' GetElementsWithReferToAggregated picks the candidate tables. GetAggregate then climbs the
' nesting chain of each row until it reaches a row in one of the cached layer-view tables, and the
' row's component references are appended to that ancestor. Model events stay suspended and
' progress is shown for the whole pass, and the outcome is reported as counts per table.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Libraries.DC


Namespace Lorrevan.Developer.Core.Modules.IFC4Layers

''' <summary>
''' Per-run state lives in fields. ModelChanged stays True after any pass that disposed rows,
''' because nothing here sets the flag back to False.
''' </summary>
Public Class RemoveAssembliesTemplate : Implements ITemplateModule, IWithModuleConfiguration

    Private _modelView As DataModelView.ModelView
    ''' <summary>
    ''' Key of the classification a table must carry to be a candidate. It is set at the start of
    ''' each pass and read by ObjectToMigrateIntoModel.
    ''' </summary>
    Private _geoContextClassificationKey As Identification.ClassificationKey
    ''' <summary>
    ''' The six layer-view table fields are filled from InScopeTables by name on each pass. Their
    ''' model tables mark the top of an aggregation chain in ObjectOutsideIntoIFC.
    ''' </summary>
    Private _layersViewTableLayers As DataModelView.TableView
    Private _layersViewTableRelAssSpaces As DataModelView.TableView
    Private _layersViewTableRelNests As DataModelView.TableView
    Private _layersViewTableRelAssElementsSpatialCont As DataModelView.TableView
    Private _layersViewTableSpaces As DataModelView.TableView
    Private _layersViewTableAnnotationsEtc As DataModelView.TableView
    ''' <summary>
    ''' Excluded from the candidates even when it carries the classification.
    ''' </summary>
    Private _modelElementsTable As DataModel.Table
    ''' <summary>
    ''' Becomes True once a pass records at least one row, and is exposed through ModelChanged.
    ''' </summary>
    Private _warningModelChanged As Boolean = False


#Region " ITemplateModule Implementation "

    Public ReadOnly Property Guid As Guid Implements IModule.Guid
        Get
            Return New Guid("131082D1-D613-46CA-B028-C5429FE1DCAF")
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IModule.Name
        Get
            Return "Odstranění asambléí"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IModule.Description
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements IModule.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements IModule.Image
        Get
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Stores the view before running the pass, while ApplyTemplate itself only reads its
    ''' parameter.
    ''' </summary>
    Public Sub Apply(ByVal modelView As DataModelView.ModelView) Implements ITemplateModule.Apply
        _modelView = modelView
        ApplyTemplate(modelView)
    End Sub

#End Region


    ''' <summary>
    ''' Same entry point as Apply, for callers inside the assembly.
    ''' </summary>
    Friend Sub RemoveAssembliesTemplate_TempCall(ByVal o As ModelView)
        _modelView = o
        ApplyTemplate(o)
    End Sub


    Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
        Get
            Return _warningModelChanged
        End Get
    End Property

    Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule.ModelViewChanged
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Runs the whole pass in order: suspend events, cache the tables, scan candidate rows, append
    ''' their component references to the aggregate that GetAggregate finds, then dispose the
    ''' recorded rows and report counts per table.
    ''' </summary>
    Private Sub ApplyTemplate(ByVal o As DataModelView.ModelView)

        Dim showProgress As Boolean = False
        Dim j As Integer
        Dim progressReporter As Progress.ProgressReporter = Nothing
        Dim rowCollectionReferences As RowCollection = Nothing
        Dim columnBase As DataModel.ColumnBase = Nothing
        Dim currentReferenceValueList As DataModel.CellValues.ReferenceValueList = Nothing
        Dim newReferenceValueList As New DataModel.CellValues.ReferenceValueList
        Dim eventsWereSuspended As Boolean

        ' Events are suspended only when the caller has not already done so. eventsWereSuspended
        ' makes the Finally block resume them only in that case, which leaves a caller's own
        ' suspension in place.
        If o.Model.IsSuspendedEvents Then
            eventsWereSuspended = True
        Else
            eventsWereSuspended = False
            o.Model.SuspendEvents(False)
        End If

        Try


        ' Apply settings
        Dim userGeometrySetting As String = String.Empty
        If _moduleConfiguration IsNot Nothing AndAlso _moduleConfiguration.TryGetValue("GeometrySetting", userGeometrySetting) Then
            If userGeometrySetting = "Compute newly imported geometry" OrElse userGeometrySetting = "Spočítat chybějící geometrii" Then
            End If
        End If


        ' Get model's table for Gis Building Elements (this table will be referenced)
        _geoContextClassificationKey = o.Cube.Classifications(Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("I4L.PA.TOV")).Key

        ' Get Layer views' tables as variables
        _layersViewTableLayers = o.InScopeTables("Layers")
        _layersViewTableRelAssSpaces = o.InScopeTables("RelAssSpaces")
        _layersViewTableRelNests = o.InScopeTables("RelNests")
        _layersViewTableRelAssElementsSpatialCont = o.InScopeTables("RelAssElementsSpatialCont")
        _layersViewTableAnnotationsEtc = o.InScopeTables("AnnotationsEtc")
        _layersViewTableSpaces = o.InScopeTables("Spaces")
        ' These lookups must run before GetElementsWithReferToAggregated and GetAggregate, because
        ' both compare tables against these fields.
        _modelElementsTable = o.Model.Tables(MODEL_ELEMENTS_TABLE_NAME)


        '1. Nájdeme všechny prvky, které jsou vnořeny do agregovaného prvku, který nechceme.
        Dim identityAggIfcIdentity As SemanticIdentity = Identities.GetIdentity("Composition.IFC.IfcElementComponent", o.Model)
        ' GetAggregate follows the nests identity upward. The component identity is both the
        ' column a candidate table must have and the reference list that is copied to the
        ' aggregate.
        Dim identityNestsIdentity As SemanticIdentity = Identities.GetIdentity("Composition.IFC.IfcRelNests", o.Model)
        Dim geoContextClassification = o.Cube.Classifications(Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("I4L.PA.TOV"))

        '2. Pro každý nalezený prvek ověříme, že má hodnotu v Agg. Prvku, který je v jiné vrstvě
        Dim elements = GetElementsWithReferToAggregated(o.Model, identityAggIfcIdentity)

        ' A dialog is started only when no progress is already running, so a caller's dialog is
        ' reused and Done is left to that caller. showProgress gates every later progress call.
        If Application.Progress.IsRunning Then
            showProgress = False
        Else
            showProgress = True
            j = 0
            Application.Progress.Start("3) Remove aggregated assemblies in different independent layer - Remove assemblies", 100, Progress.ProgressUiSettings.ImmediateDialog)
            ' The scan phase is sized by the number of candidate tables, so the bar advances once
            ' per table rather than once per row. This phase is given 30 here and the disposal
            ' phase below is given 70.
            progressReporter = New Progress.ProgressReporter(elements.Count, 30)
        End If

        Dim modifiedRows As New List(Of DataModel.Row)

        For Each table As DataModel.Table In elements

            If showProgress Then
                j = j + 1
                Application.Progress.Forward(progressReporter.GetProgressStep(j))
                Application.Progress.Info = String.Format("Processing table {0}", table.Name)
            End If

            Dim i As Integer = 0
            For Each row As DataModel.Row In table.Rows
                i = i + 1

                ' Rows with no component references are skipped. rowCollectionReferences is reused
                ' across rows and is overwritten by each successful call.
                If row.Helper.TryGetReferencedRows(DirectCast(identityAggIfcIdentity, IdentityBase).Key, rowCollectionReferences) Then

                    If showProgress Then Application.Progress.Info = String.Format("Processing table {0}, row {1} of {2}", table.Name, i, table.Rows.Count)

                    If rowCollectionReferences.Count > 0 Then
                        ' Nothing comes back when the nesting chain ends before reaching a
                        ' layer-view table, and such rows are left untouched.
                        Dim aggregateRow As DataModel.Row = GetAggregate(row, identityNestsIdentity)

                        If Not (aggregateRow Is Nothing) Then

                            '7. Nalezeme správnou hodnotu "IsPartOf" pro prvek a nastavím ho.
                            columnBase = aggregateRow.Table.Columns(DirectCast(identityAggIfcIdentity, IdentityBase).Key)
                            ' When the aggregate's table has no component column, or that cell
                            ' holds no reference list, the row is not recorded.
                            If columnBase IsNot Nothing Then
                                If aggregateRow.Helper.TryGetReferenceValueList(columnBase.Key, currentReferenceValueList) Then
                                    ' The aggregate's current list is cloned, extended with every
                                    ' referenced row and written back under the same column key,
                                    ' so the aggregate keeps its earlier references and gains this
                                    ' row's. For example, an aggregate holding R1 and R2, with a
                                    ' row that references R3, ends up holding R1, R2 and R3.
                                    newReferenceValueList = currentReferenceValueList.Clone
                                    For Each rowRef In rowCollectionReferences
                                        newReferenceValueList.Add(rowRef.Reference)
                                    Next
                                    aggregateRow.Cells.Add(columnBase.Key, newReferenceValueList)
                                    ' Only rows whose references were moved are recorded. They are
                                    ' disposed after the scan, so the enumeration of table.Rows
                                    ' finishes before any row is disposed.
                                    modifiedRows.Add(row)
                                End If
                            End If

                        End If
                    End If
                End If
            Next
        Next

        ' With no recorded rows, only an information line is reported and ModelChanged keeps its
        ' previous value.
        If modifiedRows.Count = 0 Then
            Application.ReportInformation("Žádné prvky nebyly převzaty.")
        Else
            _warningModelChanged = True

            If showProgress Then
                j = 0
                progressReporter = New Progress.ProgressReporter(modifiedRows.Count, 70)
            End If

            Dim modifiedTables As New Dictionary(Of String, Integer)
            ' Counts rows per table name while disposing them. For example, two recorded rows from
            ' table Walls and one from Beams are reported as "Walls: 2" and "Beams: 1" under a
            ' group heading that shows the total of 3.
            For Each row In modifiedRows
                If showProgress Then
                    j = j + 1
                    Application.Progress.Forward(progressReporter.GetProgressStep(j))
                    Application.Progress.Info = String.Format("Row {0} of {1}", j, modifiedRows.Count)
                End If

                If modifiedTables.ContainsKey(row.Table.Name) Then
                    modifiedTables(row.Table.Name) = modifiedTables(row.Table.Name) + 1
                Else
                    modifiedTables.Add(row.Table.Name, 1)
                End If

                ' Disposal comes after the table name has been read for the count.
                row.Dispose()
            Next

            Application.StartReportGroup(String.Format("Následující prvky byly odstraněny z agregátu, protože jsou v jiné vrstvě: {0}", modifiedRows.Count))

            For Each tableCount In modifiedTables
                Application.ReportInformation(String.Format("{0}: {1}", tableCount.Key, tableCount.Value))
            Next

            Application.EndReportGroup()
        End If

        Finally
        ' Runs even when the pass throws, so events and any progress dialog started here are
        ' always closed.
        If Not eventsWereSuspended Then
            o.Model.ResumeEvents()
        End If

        If showProgress Then
            Application.Progress.Done()
        End If
        End Try

    End Sub


    ''' <summary>
    ''' Returns True when the table backs one of the six cached layer-view tables, which is where
    ''' GetAggregate stops climbing. ApplyTemplate must fill those fields before this is called.
    ''' </summary>
    Private Function ObjectOutsideIntoIFC(ByVal o As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table) As Boolean

        If o Is _layersViewTableLayers.ModelTable Then
            Return True
        End If

        If o Is _layersViewTableRelAssSpaces.ModelTable OrElse
            o Is _layersViewTableRelNests.ModelTable OrElse
            o Is _layersViewTableRelAssElementsSpatialCont.ModelTable OrElse
            o Is _layersViewTableSpaces.ModelTable OrElse
            o Is _layersViewTableAnnotationsEtc.ModelTable Then
            Return True
        End If

        Return False

    End Function


    ''' <summary>
    ''' A table qualifies when it carries the cached classification key and is not the model
    ''' elements table.
    ''' </summary>
    Private Function ObjectToMigrateIntoModel(ByVal o As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table) As Boolean

        If Not o.Classifications.Contains(_geoContextClassificationKey) Then
            Return False
        End If

        If o Is _modelElementsTable Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Collects, in model table order, each qualifying table that lacks all four spatial and
    ''' feature identities and has a column for the given identity's key. An empty list makes the
    ''' scan loop do nothing.
    ''' </summary>
    Private Function GetElementsWithReferToAggregated(ByVal m As DataModel.Model, ByVal idnt As Identification.IdentityBase) As List(Of DataModel.Table)

        GetElementsWithReferToAggregated = New List(Of DataModel.Table)

        For Each t As Table In m.Tables
            If ObjectToMigrateIntoModel(t) AndAlso
                Not t.Identities.Contains("Interpretation.ProjectModel.IfcSpatialElement") AndAlso
                Not t.Identities.Contains("Interpretation.ProjectModel.IfcFeatureElement") AndAlso
                Not t.Identities.Contains("Interpretation.ProjectModel.IfcFeatureElementAddition") AndAlso
                Not t.Identities.Contains("Interpretation.ProjectModel.IfcFeatureElementSubtraction") AndAlso
                t.Columns.Contains(idnt.Key) Then
                GetElementsWithReferToAggregated.Add(t)
            End If
        Next

    End Function


    ''' <summary>
    ''' Follows references for identity s, always taking the first referenced row, and returns the
    ''' first row whose table is a layer-view table. For example, if row A refers to B in an element
    ''' table and B refers to C in the Layers view's table, the call on A recurses once and returns
    ''' C. Returns Nothing as soon as a row in the chain has no such reference.
    ''' </summary>
    Private Function GetAggregate(ByVal o As DataModel.Row, ByVal s As Identification.IdentityBase) As DataModel.Row
        Dim rowCollection As RowCollection = Nothing

        If o.Helper.TryGetReferencedRows(s.Key, rowCollection) = False Then
            Return Nothing
        End If

        Dim obj = rowCollection.First
        If ObjectOutsideIntoIFC(obj.Table) Then
            Return obj
        Else
            Return GetAggregate(obj, s)
        End If
    End Function

#Region " IWithModuleConfiguration Implementation "

    Private _moduleConfiguration As ModuleConfiguration

    ''' <summary>
    ''' Created lazily on first read. Until then the field is Nothing, which ApplyTemplate checks
    ''' before looking up GeometrySetting.
    ''' </summary>
    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            If _moduleConfiguration Is Nothing Then
                _moduleConfiguration = New ModuleConfiguration()
            End If
            Return _moduleConfiguration
        End Get
    End Property

#End Region

End Class

End Namespace
