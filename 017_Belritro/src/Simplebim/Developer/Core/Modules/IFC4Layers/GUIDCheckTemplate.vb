Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Collections.ObjectModel

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    ''' <summary>
    ''' Checks every table that has an "Ifc-Guid" column and replaces invalid or repeated values, so
    ''' that afterwards each identifier in the model occurs only once.
    ''' </summary>
    Public Class GUIDCheckTemplate : Implements ITemplateModule2, IWithModuleConfiguration


#Region "Values that have to be configured by the user"

        ''' <summary>
        ''' Constant Guid for this Module (to be generated in Visual Studio using Tools > GUID Generator > Registry Format).
        ''' </summary>
        ''' <value>The unique identifier.</value>
        Public ReadOnly Property Guid As System.Guid Implements ITemplateModule2.Guid
            Get
                Return New System.Guid("{E3078832-89FD-47D5-BFA3-5BFF6A67F9C2}")
            End Get
        End Property

        ''' <summary>
        ''' Constant name. Name of the module that will be shown under Modules list in Extras.
        ''' </summary>
        Public ReadOnly Property Name As String Implements ITemplateModule2.Name
            Get
                Return "GUID Prüfung"
            End Get
        End Property

        ''' <summary>
        ''' Constant description that will be shown in Extras > Modules list as second line.
        ''' </summary>
        Public ReadOnly Property Description As String Implements ITemplateModule2.Description
            Get
                Return "Prüft die GUIDs der IFC-Objekte auf Einzigartigkeit"
            End Get
        End Property

        ''' <summary>
        ''' Specifies if the module is enabled by default.
        ''' Disabled modules will not be applied.
        ''' </summary>
        Public ReadOnly Property Enabled As Boolean Implements ITemplateModule2.Enabled
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' If provided specific Image wille be shwon activities in the GUI. Settings this property Nothing or not implementing it at all will show default (third party) image.
        ''' </summary>
        Public ReadOnly Property Image As System.Drawing.Bitmap Implements ITemplateModule2.Image
            Get
                Return Nothing
            End Get
        End Property

#End Region

#Region "Methods that have to be implemented"

        ''' <summary>
        ''' In manual execution (where user will explicitly choose module to be applied on certain dataModelView,
        ''' Apply(modeView) method will determine what is going to happen.
        ''' </summary>
        ''' <param name="modelView"></param>
        Public Sub Apply(modelView As DataModelView.ModelView) Implements ITemplateModule2.Apply
            Me.CheckGuids(modelView.Model)
        End Sub

        ''' <summary>
        ''' In automatic execution Action(model) method will determine what is going to happen.
        ''' </summary>
        ''' <param name="o"></param>
        Friend Sub Action(o As DataModel.Model)
            Me.CheckGuids(o)
        End Sub

#End Region

#Region "These propeties will be ignored for ITemplateModule - rather leave them as is"

        Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule2.ModelChanged
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' For ITemplateModule2 this property will be ignored, since they are always applied manually, so the first Template module apply method
        ''' will be executed. For ITemplateModule leave this property as is in order to apply module properly through ApplyRuleSet method.
        ''' </summary>
        Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule2.ModelViewChanged
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule2.ReferenceGeometryChanged
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsUndoable As Boolean Implements ITemplateModule2.IsUndoable
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property OldNames As ReadOnlyCollection(Of String) Implements ITemplateModule2.OldNames
            Get
                Return New List(Of String) From {
                    "Core.Modules.IFCLayers.CreateGUID",
                    "Core.Modules.IFCLayers.CheckGUID"}.AsReadOnly
            End Get
        End Property

        Private hasGuidProblems As Boolean

#End Region

#Region "Add Configuration in ModuleConfiguration object."
        'These lines are needed to use the configuration functionalities
        Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
            Get
                If theConfiguration Is Nothing Then
                    theConfiguration = New ModuleConfiguration()
                End If
                Return theConfiguration
            End Get
        End Property
        Private theConfiguration As ModuleConfiguration
#End Region

        ''' <summary>
        ''' GuidDict holds every identifier seen so far plus every one assigned here; only its keys
        ''' matter. The first row in table and row order keeps its identifier, and every later row
        ''' with the same value is given a new one.
        ''' </summary>
        Private Sub CheckGuids(o As DataModel.Model)

            ' GUID prüfen
            Dim elemAttr As Row
            Dim GuidDict As New Dictionary(Of String, Boolean)
            Dim SameGuids As New Dictionary(Of String, List(Of String))
            Dim lRep As New List(Of String)
            Dim createReports As Boolean = False
            Dim noRows As Integer = 0
            Dim progressRep As ProgressReporter = Nothing
            Dim guidCol As ColumnBase = Nothing
            Dim tryGUID As String = String.Empty
            Dim newGuid As String = String.Empty
            Dim ce As CommandEngine
            Dim wasInUndoScope As Boolean
            Dim noMessages As Integer

#Region "Collect all GUIDs from the complete model and check if there are multiple occurences"
            ' Reset on every run, so the flag only describes the most recent check.
            hasGuidProblems = False

            Configuration.Contains("GUID-Fehler-Berichterstellung")
            ' If a progress operation is already running, no progress bar of its own is started.
            ' createReports only controls the progress calls; the report output further down is
            ' still written.
            If Application.Progress.IsRunning Then
                createReports = False
            Else
                createReports = True
                ' Maps the number of tables onto 100 progress steps. noRows counts tables here,
                ' not rows.
                progressRep = New ProgressReporter(o.Tables.Count, 100)
                noRows = 0
                Application.Progress.Start("Erstelle Meldungen", 100)
            End If

            ce = CommandEngine.Create()
            ' If the caller already has an undo scope open, the changes join it and the caller
            ' closes it. Otherwise this method opens its own scope, so all replacements undo as
            ' one step.
            If ce.IsInUndoScope Then
                wasInUndoScope = True
            Else
                ce.BeginUndoScope()
            End If

            For Each tbl As Table In o.Tables

                If createReports Then
                    noRows = noRows + 1
                    Application.Progress.Forward(progressRep.GetProgressStep(noRows))
                End If

                If tbl.TryGetColumn("Ifc-Guid", guidCol) Then
                    ' It is pure paranoia but the column might contain empty values. 
                    ' In a preprocessing step all values are checked if they are valid GUIDs (22 characters r.e. [0-9A-Za-z_$])
                    ' Falls Zeichenfremd, wird ein neue GUID erstellt
                    ' Falls Wert in der Tabelle enthalten ist, kommt das Element in die GUID Liste  

                    Dim attrGuid As System.Guid
                    Dim cc As SetCellValuesString
                    For Each elemAttr In tbl.Rows

                        Dim problem As Boolean = False
                        Dim duplicate As Boolean = False
                        tryGUID = elemAttr.Helper.GetString(guidCol)
                        ' Invalid values, including empty ones, never enter GuidDict. Two rows
                        ' with the same invalid value are therefore both treated as problems, not
                        ' as duplicates.
                        If Not Libraries.IFC4.Functions.IsValidIfcGuid(tryGUID) Then
                            ' Problem, keine valide GUID! Es wird später eine egzeugt
                            problem = True
                        ElseIf GuidDict.ContainsKey(tryGUID) Then
                            ' Falls die Doublette gefunden wurde.
                            duplicate = True
                            ' Counts duplicate rows, not distinct duplicated values. Three rows
                            ' sharing one identifier add 2.
                            noMessages = noMessages + 1
                        Else
                            ' The first valid occurrence is registered and keeps its value.
                            GuidDict.Add(tryGUID, False)
                        End If

                        If problem Or duplicate Then
                            ' A fresh identifier in IFC form is used as the first candidate.
                            ' CreateNewGuid draws again while the candidate is already known.
                            attrGuid = System.Guid.NewGuid()
                            CreateNewGuid(Libraries.IFC4.Functions.GetIfcGuid(attrGuid), GuidDict, newGuid)
                            cc = New SetCellValuesString(guidCol, {elemAttr}, newGuid)
                            ' Each replacement is its own command and is recorded in the undo
                            ' scope opened above.
                            ce.DoModelCommandWithUndo(o, cc)

                            If duplicate Then
                                ' Maps the original repeated identifier to all replacements issued
                                ' for it. The row that kept the original is not listed.
                                If SameGuids.ContainsKey(tryGUID) Then
                                    SameGuids(tryGUID).Add(newGuid)
                                Else
                                    Dim newList As New List(Of String)
                                    newList.Add(newGuid)
                                    SameGuids.Add(tryGUID, newList)
                                End If
                            Else
                                lRep.Add(String.Format("", tryGUID, newGuid.ToString()))
                            End If

                            ' in eine Liste schreiben
                            GuidDict.Add(newGuid, False)
                        End If
                    Next

                End If

            Next
            ' Only a scope opened by this method is closed here.
            If Not wasInUndoScope Then
                ce.EndUndoScope()
            End If

            ' Set only when at least one value was replaced.
            If SameGuids.Count <> 0 OrElse lRep.Count <> 0 Then
                hasGuidProblems = True

                If noMessages > 0 Then
                    Application.ReportInformation(String.Format("", noMessages))
                    ' Groups per duplicated value are written only below 1000 duplicate rows. From
                    ' 1000 on, only the total is reported.
                    If noMessages < 1000 Then
                        For Each sameKey As String In SameGuids.Keys
                            Application.StartReportGroup(String.Format("", sameKey))
                            For Each sameGuid As String In SameGuids(sameKey)
                                Application.ReportInformation(sameGuid)
                            Next
                            Application.EndReportGroup()
                        Next
                    End If
                End If

                If lRep.Count > 0 Then
                    ' Invalid values are listed individually up to 1000. Above that, only their
                    ' count is reported.
                    If lRep.Count > 1000 Then
                        Application.ReportInformation(String.Format("", lRep.Count))
                    Else
                        Application.StartReportGroup(String.Format("", lRep.Count))
                        For Each repLine As String In lRep
                            Application.ReportInformation(repLine)
                        Next
                        Application.EndReportGroup()
                    End If
                End If
            Else
                Application.ReportInformation("")
            End If
#End Region

            ' Only the progress operation started by this method is finished.
            If createReports Then
                Application.Progress.Done()
            End If

        End Sub

        Private Sub CreateNewGuid(ByVal theCandidate As String,
                                  ByVal theGuidDict As Dictionary(Of String, Boolean),
                                  ByRef theNewGuid As String)

            ' theGuidDict is not changed here; the caller adds the returned value, so the next
            ' search also avoids it.
            Do While theGuidDict.ContainsKey(theCandidate)
                ' Falls der GUID bereits vergeben ist, wird ein neuer GUID angelegt und der Prozess wiederholt.
                theCandidate = Libraries.IFC4.Functions.GetIfcGuid(System.Guid.NewGuid())
            Loop
            theNewGuid = theCandidate

        End Sub

    End Class
End Namespace
