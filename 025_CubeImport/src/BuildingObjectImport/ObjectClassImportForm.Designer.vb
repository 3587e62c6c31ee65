Imports Infragistics.Win

Namespace BuildingObjectImport
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjectClassImportForm
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer
    Friend WithEvents _headerLabel As Misc.UltraLabel
    Friend WithEvents _fullOptionSet As UltraWinEditors.UltraOptionSet
    Friend WithEvents _cancelButton As Misc.UltraButton
    Friend WithEvents _importButton As Misc.UltraButton
    Friend WithEvents _filterHintLabel As Misc.UltraLabel
    Friend WithEvents _buildingStoreysHintLabel As Misc.UltraLabel
    Friend WithEvents _filterSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents _objectClassesOptionSet As UltraWinEditors.UltraOptionSet
    Friend WithEvents _objectClassDropLabel As Misc.UltraLabel
    Friend WithEvents _buildingStoreysOptionSet As UltraWinEditors.UltraOptionSet
    Friend WithEvents _buildingStoreyDropLabel As Misc.UltraLabel
    Friend WithEvents _objectClassesLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _objectClassesInView As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents _buildingStoreysLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _buildingStoreysInView As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents _buildingStoreysOutView As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents _filterLabel As Misc.UltraLabel
    Friend WithEvents _peekOptionSet As UltraWinEditors.UltraOptionSet
    Friend WithEvents _filteredOptionSet As UltraWinEditors.UltraOptionSet
    Friend WithEvents _headerPicture As PictureBox
    Friend WithEvents _objectClassesDontLabel As Misc.UltraLabel
    Friend WithEvents _objectClassesDoLabel As Misc.UltraLabel
    Friend WithEvents _filterGroupBox As Misc.UltraGroupBox
    Friend WithEvents _buildingStoreysDontLabel As Misc.UltraLabel
    Friend WithEvents _buildingStoreysDoLabel As Misc.UltraLabel
    Friend WithEvents _mainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _headerPanel As System.Windows.Forms.Panel
    Friend WithEvents _objectClassDropInfoLabel As Misc.UltraLabel
    Friend WithEvents _buildingStoreyDropInfoLabel As Misc.UltraLabel
    Friend WithEvents _objectClassesTabs As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents _sharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents _objectClassesDropInfoPage As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents _objectClassesListPage As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents _objectClassesInLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _buildingStoreysTabs As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents _sharedControlsPage2 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents _buildingStoreyDropInfoPage As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents _buildingStoreysInLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _buildingStoreyListPage As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents _annotationsCheck As UltraWinEditors.UltraCheckEditor
    Friend WithEvents _spaceBoundariesCheck As UltraWinEditors.UltraCheckEditor
    Friend WithEvents _objectClassesOutView As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents _objectClassesHeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents _buildingStoreysHeaderPanel As System.Windows.Forms.Panel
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
