' Runs template modules, called tools, against the player's active model view, and shows an event
' log viewer. The short RunTool overload passes no configuration to the full one, which looks the
' template up, optionally copies a configuration into it, raises BeforeRunTool so handlers can
' cancel, applies it, and reports the outcome through ToolRun. InitializeViews resets the table,
' row and column view collections and their active-view guids as one set.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Migration
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Desktop.Loader
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.BatchDataOperations
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Desktop.IO
Imports Belritro.Simplebim.Developer.Desktop.Commands.Reporting
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Desktop.Workspace

Namespace Players
Partial Public Class SingleModelPlayer

#Region "Fields"

''' <summary>
''' These collections and the three active-view guids below are only reset together, by
''' InitializeViews.
''' </summary>
Private myTableViewCollection As DataModelView.TableViewCollection
Private myRowViewCollection As DataModelView.RowViewCollection
Private myColumnViewCollection As DataModelView.ColumnViewCollection
Private myActiveTableViewGuid As Guid
Private myActiveRowsViewGuid As Guid
Private myActiveColumnsViewGuid As Guid

#End Region

#Region "Methods"

Public Function RunTool(ByVal guid As Guid, ByVal showReport As Boolean, ByVal parentForm As Form) As Boolean
    ' Passing Nothing leaves the tool's own configuration untouched.
    Return Me.RunTool(guid, showReport, Nothing, parentForm)
End Function

''' <summary>
''' A tool is a template module applied to the active model view. A given configuration is copied
''' into a tool that has one; a failure is shown to the user when showReport is set.
''' </summary>
Public Function RunTool(ByVal guid As Guid, ByVal showReport As Boolean, ByVal configuration As ModuleConfiguration, ByVal parentForm As Form) As Boolean
    ' Returns False before any event is raised, so listeners never see attempts on a missing
    ' template or with no active model.
    If Not _moduleLoader.TemplateExists(guid) OrElse Not HasActiveModel Then Return False
    Dim info As Core.Runtime.Loader.ModuleInfo = _moduleLoader.GetTemplateInfo(guid)
    Dim tool As Layers.ITemplateModule = _moduleLoader.GetTemplate(guid)
    If configuration IsNot Nothing AndAlso TypeOf tool Is IWithModuleConfiguration Then
        configuration.Copy(CType(tool, IWithModuleConfiguration).Configuration)
    End If
    ' Tools that do not implement ITemplateModule2 are always treated as not undoable.
    Dim undoable As Boolean = TypeOf tool Is Layers.ITemplateModule2 AndAlso CType(tool, Layers.ITemplateModule2).IsUndoable
    Dim before As New BeforeRunToolEventArgs(info, undoable)
    RaiseEvent BeforeRunTool(Me, before)
    If before.Cancel Then
        ' A cancelled run still raises ToolRun, so every raised BeforeRunTool is matched by one
        ' ToolRun.
        RaiseEvent ToolRun(Me, New ToolRunEventArgs(False, True))
        Return False
    End If
    Try
        tool.Apply(ActiveModelView.ModelView)
    Catch ex As Exception
        ' The exception is not rethrown; ToolRun is raised first, then the message is shown only
        ' if showReport is set.
        RaiseEvent ToolRun(Me, New ToolRunEventArgs(True, False))
        If showReport Then Messages.ShowError(info.Name, ex.Message, parentForm)
        Return False
    End Try
    ' The change flag is True if the tool reports any of the three changes.
    RaiseEvent ToolRun(Me, New ToolRunEventArgs(info, undoable, tool.ModelViewChanged OrElse tool.ModelChanged OrElse tool.ReferenceGeometryChanged))
    Return True
End Function

Public Sub ShowEventLog(ByVal events As IEnumerable(Of EventLogItemEventArgs), ByVal count As Integer, ByVal parentForm As Form)
    Try
        ' Reading parentForm.Icon means a Nothing parentForm fails here and goes to the error
        ' path; Using disposes the viewer once the modal dialog closes.
        Using f As New frmEventLogViewer(events, count, parentForm.Icon)
            f.ShowDialog(parentForm)
        End Using
    Catch ex As Exception
        Messages.ShowError(XlfText.M32830, String.Format(XlfText.M32876, ex.Message), parentForm)
    End Try
End Sub

#End Region


''' <summary>
''' Sets variable for views of tables, columns and rows
''' </summary>
Private Sub InitializeViews()
    myTableViewCollection = New DataModelView.TableViewCollection
    myRowViewCollection = New DataModelView.RowViewCollection
    myColumnViewCollection = New DataModelView.ColumnViewCollection

    ' Guid.Empty marks that no view of that kind is active.
    myActiveTableViewGuid = Guid.Empty
    myActiveColumnsViewGuid = Guid.Empty
    myActiveRowsViewGuid = Guid.Empty
End Sub

#Region "Events"


#End Region

End Class
End Namespace
