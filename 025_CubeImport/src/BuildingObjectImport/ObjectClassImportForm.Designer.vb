Imports Infragistics.Win

Namespace BuildingObjectImport
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjectClassImportForm
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer
    Friend WithEvents ulblHeader As Misc.UltraLabel
    Friend WithEvents ucmdCancel As Misc.UltraButton
    Friend WithEvents ucmdImport As Misc.UltraButton
    Friend WithEvents UltraLabel2 As Misc.UltraLabel
    Friend WithEvents scFilter As System.Windows.Forms.SplitContainer
    Friend WithEvents uosObjectClasses As UltraWinEditors.UltraOptionSet
    Friend WithEvents UltraLabel3 As Misc.UltraLabel
    Friend WithEvents uosBuildingStoreys As UltraWinEditors.UltraOptionSet
    Friend WithEvents UltraLabel4 As Misc.UltraLabel
    Friend WithEvents tlpBuildingStoreys As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UltraLabel5 As Misc.UltraLabel
    Friend WithEvents uosPeek As UltraWinEditors.UltraOptionSet
    Friend WithEvents uosFiltered As UltraWinEditors.UltraOptionSet
    Friend WithEvents pbHeader As PictureBox
    Friend WithEvents ulblObjectClassesDont As Misc.UltraLabel
    Friend WithEvents ugbFilter As Misc.UltraGroupBox
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents panelHeader As System.Windows.Forms.Panel
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents utpcObjectClassesDropInfo As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents utpcObjectClassesList As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tlpObjectClassesIn As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UltraTabSharedControlsPage2 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents utpcBuildingStoreyDropInfo As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tlpBuildingStoreysIn As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents utpcBuildingStoreyList As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents uceAnnotations As UltraWinEditors.UltraCheckEditor
    Friend WithEvents panelObjectClassesHeader As System.Windows.Forms.Panel
    Friend WithEvents panelBuildingStoreysHeader As System.Windows.Forms.Panel
    Private _dragStartPoint As System.Drawing.Point
    Private _dragSource As DragSource
    Private _filterCriteria As FilterCriteria
    Private _isLoaded As Boolean
    Private _selectedObjectClasses As List(Of String)
    Private _selectedBuildingStoreys As List(Of String)
    Private _isUpdating As Boolean
    Private _enableSpaceBoundaries As Boolean
    Private _lastFilterText As String

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Me._components IsNot Nothing Then
                Me._components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
