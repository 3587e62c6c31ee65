' Sets default field mappings that connect Infragistics schedule appointment and owner bindings to
' the add-on's data columns. It also defines a record that pairs a location name with a color. A
' snapshot class compares the rows running at one moment with the rows of the previous snapshot.
' The two extension methods only assign member names, so they can be called in either order.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinSchedule
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Desktop.Players

Namespace Belritro.Simplebim.Editor.Addon.CMovie

Partial Public Class ControlCMovie
    Inherits System.Windows.Forms.UserControl

End Class

Public Module BindingExtensions

    <System.Runtime.CompilerServices.Extension()>
    Public Sub CreateDefaultAppointmentBindingMap(ByVal binding As AppointmentsDataBinding)

        ' Appointments show the NAME column as their subject and take their time span from the
        ' planned start and end columns.
        binding.SubjectMember = Linguistics.Context.Language.Code.[Shared].Linguistic.NAME

        binding.StartDateTimeMember = Linguistics.Context.Language.Code.Editor.Addon.CMovie.Scheduling.START_PLANNED
        binding.EndDateTimeMember = Linguistics.Context.Language.Code.Editor.Addon.CMovie.Scheduling.END_PLANNED

        ' The schedule links each appointment to the owner whose key value equals this linguistic
        ' GUID column.
        binding.OwnerKeyMember = Linguistics.Context.Language.Code.[Shared].Linguistic.GUID
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub CreateDefaultAOwnerBindingMap(ByVal binding As OwnersDataBinding)

        binding.NameMember = Linguistics.Context.Language.Code.[Shared].Linguistic.NAME
        ' The owner key reads the geometric GUID column, so an appointment is linked only where
        ' that value equals its linguistic GUID.
        binding.KeyMember = Linguistics.Context.Language.Code.[Shared].Geometric.GUID
    End Sub

End Module

Public Class Location
    Public Property Name As String

    Public Property Color() As Color

    Public Sub New(name As String, color As Color)
        Me.Name = name
        Me.Color = color
    End Sub

End Class
End Namespace

Namespace CalendarSnapshots
''' <summary>
''' Holds three row sets for one moment, set only in the constructor.
''' </summary>
Friend Class RowViewSnapshot


#Region " PUBLIC PROPERTY "

    Friend ReadOnly Property GetPrimaryRows() As RowViewCollection
    Friend ReadOnly Property GetSecondaryRows() As RowViewCollection
    Friend ReadOnly Property GetTertiaryRows() As RowViewCollection

    Public ReadOnly Property GetCapturedAt() As Date

#End Region

    ''' <summary>
    ''' Primary: the rows of the tasks running at time. Secondary: those of them not running in the
    ''' previous snapshot (they get the highlight). Tertiary: the previous rows no longer running
    ''' (their highlight is removed).
    ''' </summary>
    Friend Sub New(time As Date, rows As RowViewCollection, previousRows As RowViewCollection)
        GetCapturedAt = time
        GetPrimaryRows = rows
        ' The subtraction runs on a clone rather than on rows, which primary keeps. For example,
        ' rows {A,B} with previous {B,C} give secondary {A}.
        GetSecondaryRows = rows.Clone()
        GetSecondaryRows.Subtract(previousRows)
        ' The same pair gives tertiary {C}; cloning keeps previousRows itself out of the
        ' subtraction.
        GetTertiaryRows = previousRows.Clone()
        GetTertiaryRows.Subtract(rows)
    End Sub

End Class
End Namespace
