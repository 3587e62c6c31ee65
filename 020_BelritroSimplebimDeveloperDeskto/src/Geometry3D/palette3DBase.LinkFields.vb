Imports Infragistics.Win
Imports Infragistics.Win.FormattedLinkLabel
Imports Simplebim.Core.DataCube
Imports Simplebim.Core.DataCube.Tables
Imports Simplebim.Core.DC.Gws
Imports Simplebim.Core.Math
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.Events.Input
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl

#Region "Datenfelder"

    ''' <summary>
    ''' Passed to the bucket manager's Refresh on each LoadData.
    ''' </summary>
    Private _currentViewName As String

    ''' <summary>
    ''' Panel to Link to
    ''' </summary>
    Private _infraElements As Dictionary(Of Integer, UltraFormattedLinkLabel)

    ''' <summary>
    ''' Passed with _infraElements to the bucket refresh in LoadData.
    ''' </summary>
    Private _factGroupLinks As Dictionary(Of Integer, UltraFormattedLinkLabel)


    ''' <summary>
    ''' LoadData resets this to 0 before colours and buckets are rebuilt.
    ''' </summary>
    Private _nullModelKey As Integer


    ''' <summary>
    ''' While True, the drag-enter, drop and key handlers return before doing anything.
    ''' </summary>
    Private _scrollBusy As Boolean
    ''' <summary>
    ''' Replaced and started again whenever an arrow key creates a fly timer, so it times from the
    ''' latest such press.
    ''' </summary>
    Dim stw As Stopwatch

#End Region

#Region "public Methoden"



#End Region

#Region "Exploder Inputs"














#Region "Implemenation of IKeyEventProvider"


#End Region

#End Region

End Class
End Namespace
