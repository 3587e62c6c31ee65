' Adds jump columns and opening and filling identities to an IFC 4 model, at most once per model.
' Process does nothing unless the model has an IfcRelVoidsElement table and lacks the
' DCMOD_IFC_JUMP metadata marker. Otherwise it sets the marker, reports progress, and runs the two
' Jump calls in order. Any exception from those calls becomes an application warning instead of
' propagating.
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Imports Belritro.Simplebim.Developer.Core.Progress

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
Public NotInheritable Class IFCJumpLayer
    Implements ILayerModule
    Implements IWithProgressReporting

    ''' <summary>
    ''' The GUID comes from a fixed string, so every call yields an equal identifier for this
    ''' module.
    ''' </summary>
    Public ReadOnly Property Guid As System.Guid Implements ILayerModule.Guid
        Get
            Return New System.Guid("94F7DE55-EEBE-4E90-AAE9-2AD223D72D4E")
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements IModule.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IModule.Name
        Get
            Return "IFC 4 JumpLayer"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IModule.Description
        Get
            Return "Adding jump layers for IFC 4"
        End Get
    End Property

    Public ReadOnly Property Image As Drawing.Bitmap Implements IModule.Image
        Get
            Return Nothing
        End Get
    End Property

    Public Sub Process(model As Model) Implements ILayerModule.Process
        ' Without this table no marker is set, so a later call can still process the model once
        ' the table exists.
        If Not model.Tables.Contains(IfcTableName.IfcRelVoidsElement) Then
            Exit Sub
        End If
        ' The marker is written before the work runs, so a model whose attempt ended in a warning
        ' is skipped on every later call too.
        If Not model.Metadata.Contains("DCMOD_IFC_JUMP") Then
            model.Metadata.SetItem("DCMOD_IFC_JUMP")
            RaiseEvent ProgressInfoChanged(String.Format("Creating JumpLayers"))
        Else
            Exit Sub
        End If
        Try
            Jump.AddJumpColumns(model, True)
            Jump.AddOpeningAndFillingsBelritroIdentities(model)
        Catch ex As Exception
            Application.ReportWarning("Cannot write JumpLayers: " + ex.Message)
        End Try

    End Sub

    Public Event ProgressInfoChanged(message As String) Implements IWithProgressReporting.ProgressInfoChanged
    ''' <summary>
    ''' These three events exist only to satisfy the interface; nothing in this class raises them.
    ''' </summary>
    Public Event ProgressSectionCompleted As IWithProgressReporting.ProgressSectionCompletedEventHandler Implements IWithProgressReporting.ProgressSectionCompleted
    Public Event ProgressSectionStarted As IWithProgressReporting.ProgressSectionStartedEventHandler Implements IWithProgressReporting.ProgressSectionStarted
    Public Event TaskStepsCompleted As IWithProgressReporting.TaskStepsCompletedEventHandler Implements IWithProgressReporting.TaskStepsCompleted

    Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
        Get
            ' Progress is reported only through ProgressInfoChanged messages, not through
            ' sections.
            Return Nothing
        End Get
    End Property
End Class
End Namespace
