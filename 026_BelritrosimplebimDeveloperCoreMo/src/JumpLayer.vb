' Layer module that adds jump (next) columns to a model, reporting its progress through the
' IWithProgressReporting events. Process first checks that the model has an IfcRoot table. It then
' checks a metadata flag so that each model is handled only once. After that it hands the work to
' Jump.AddJumpColumns, and any failure there becomes a warning instead of an exception.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Progress
Imports System.Drawing


''' <summary>Adds jump (next) columns to models that contain IfcRoot entities</summary>
Public NotInheritable Class JumpLayer
    Implements ILayerModule
    Implements IWithProgressReporting


#Region " IWithProgressReporting compliance "
    ' ReSharper disable CheckNamespace
    Public Event ProgressInfoChanged(ByVal info As String) _
       Implements IWithProgressReporting.ProgressInfoChanged
    Public Event ProgressSectionCompleted() _
       Implements IWithProgressReporting.ProgressSectionCompleted
    Public Event ProgressSectionStarted(ByVal totalTaskStepCount As Integer, ByVal totalProgressStepCount As Integer) _
       Implements IWithProgressReporting.ProgressSectionStarted
    Public Event TaskStepsCompleted(ByVal completedSteps As Integer) _
       Implements IWithProgressReporting.TaskStepsCompleted
    Public ReadOnly Property ProgressSections As ProgressStepCollection _
       Implements IWithProgressReporting.ProgressSections
        Get
            ' No progress sections are supplied, and of the declared events only
            ' ProgressInfoChanged is raised, from Process.
            Return Nothing
        End Get
    End Property
    ' ReSharper restore CheckNamespace
#End Region


#Region " ILayerModule compliance "

   Public ReadOnly Property Guid As Guid Implements ILayerModule.Guid
      Get
         ' The value is fixed, so the module keeps the same identity across calls and instances.
         Return New Guid("{E24C1CAF-7490-49C3-8C09-94A1901AFAC2}")
      End Get
   End Property


   Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
      Get
         Return True
      End Get
   End Property


   Public ReadOnly Property Name As String Implements ILayerModule.Name
      Get
         Return "Jump layer"
      End Get
   End Property


   Public ReadOnly Property Description As String Implements ILayerModule.Description
      Get
         Return "Adds a column 'next' which points to the next entity in a Referencing chain. " &
                "Examples: next building story after this one, room after this one," &
                " etc. This is useful when calculating the Area Schedule. " &
                "Result has advantage makes the subsequent table joins simpler and faster."
      End Get
   End Property


   Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
      Get
         Return My.Resources.IFC_16
      End Get
   End Property

#End Region ' ILayerModule compliance


    Public Sub Process(model As Model) Implements ILayerModule.Process

        ' Models without an IfcRoot table are returned unchanged, and no metadata flag is set on
        ' them.
        If Not model.Tables.Contains(Identities.GetEntityIdentityKey("IfcRoot")) Then Return

        ' The metadata flag makes every Process call after the first one on the same model do
        ' nothing.
        If model.Metadata.Contains("Next-column-added") Then Return

        ' The flag is set before the attempt, so if AddJumpColumns throws, later calls still
        ' return early rather than retrying.
        model.Metadata.SetItem("Next-column-added")

        ' Add jump (next) column.
        '
        RaiseEvent ProgressInfoChanged(String.Format("Adding next"))

        Try
            Jump.AddJumpColumns(model)

        Catch ex As Exception
            ' Any exception becomes a warning carrying its message, so this step never lets an
            ' exception escape Process.
            Application.ReportWarning(": can't add columns: " & ex.Message)
        End Try

    End Sub


End Class
