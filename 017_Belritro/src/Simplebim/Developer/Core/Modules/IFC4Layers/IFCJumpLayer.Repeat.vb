Imports System.Drawing
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Tables
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Progress

Namespace simplebim.Developer.Core.Modules.IFC4Layers

    ''' <summary>
    ''' Layer module that adds jump columns and opening and filling identities to models that have
    ''' an "Elements" table.
    ''' </summary>
    Public NotInheritable Class IFCJumpLayer
        Implements ILayerModule
        Implements IWithProgressReporting

        Public ReadOnly Property Guid As Guid Implements ILayerModule.Guid
            Get
                ' A new Guid object is built on each call, but it always has the same value.
                Return New Guid("dee0668b-e176-4a61-8dfd-4116c79f548a")
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ILayerModule.Name
            Get
                Return "Jump Information"
            End Get
        End Property

        Public ReadOnly Property Description As String Implements ILayerModule.Description
            Get
                Return "Belritro Jump Information."
            End Get
        End Property

        Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
            Get
                Return Nothing
            End Get
        End Property

        Public Sub Process(model As Model) Implements ILayerModule.Process
            ' Models without an "Elements" table are left untouched, with no marker and no
            ' progress message.
            If model.Tables.Contains("Elements") = False Then Exit Sub

#Disable Warning BC42016 ' Konverze z typu String na typ Boolean.
            If model.Metadata.Contains("IFCJump") = True Then Exit Sub
#Enable Warning BC42016 ' Konverze z typu String na typ Boolean.
            ' The marker is set before the work in the Try block and is never removed, so it stays
            ' set even when adding the columns fails.
            model.Metadata.SetItem("IFCJump")

            RaiseEvent ProgressInfoChanged(String.Format("Adding Jump columns."))

            ' Both steps share one Try, so a failure in the first skips the second and produces a
            ' single warning.
            Try
                'jump information
#Disable Warning BC42030 ' Proměnná byla předána do procedury jako odkaz, ale před předáním nebyla nastavena žádná hodnota. Runtime knihoven selže, pokud se procedura pokusí odkazovanou proměnnou přečíst.
                Jump.AddJumpColumns(model, True)
#Enable Warning BC42030 ' Proměnná byla předána do procedury jako odkaz, ale před předáním nebyla nastavena žádná hodnota. Runtime knihoven selže, pokud se procedura pokusí odkazovanou proměnnou přečíst.
                Jump.AddOpeningAndFillingsBelritroIdentities(model)

            Catch ex As Exception
                ' The error is reported as a warning and not rethrown, so Process returns normally
                ' to its caller.
                Application.ReportWarning("Jump olumns not added." + ex.Message)
                Exit Sub
            End Try

        End Sub

#Disable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Disable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Disable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Disable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Disable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Disable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
        ''' <summary>
        ''' Of these events, only ProgressInfoChanged is raised in this class.
        ''' </summary>
        Public Event ProgressInfoChanged(info As String) Implements IWithProgressReporting.ProgressInfoChanged
        Public Event ProgressSectionCompleted(section As ProgressSection) Implements IWithProgressReporting.ProgressSectionCompleted
        Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
        Public Event ProgressSectionStarted(section As ProgressSection) Implements IWithProgressReporting.ProgressSectionStarted
        Public Event TaskStepsCompleted(steps As Integer) Implements IWithProgressReporting.TaskStepsCompleted
#Enable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Enable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Enable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Enable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Enable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML
#Enable Warning BC42309 ' Nejsou dodány odkazy XML pro pro komentáře typu jazyka XML

    End Class

End Namespace
