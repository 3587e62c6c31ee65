' Stand-in for the Altalin v5 platform's UI helpers (host program, not in the repository): the
' guide-line colours, the glyph check box, basic grid settings and the entity-type combo wrapper.
Imports Altalin.BIM.Models.Design.Metadata

Namespace Altalin.v5.Platform.UI.Resources
    Public NotInheritable Class ClsUICommon
        Public Enum PnuStyle
            Navigation
            Content
            Actions
            ctlHeaderImage
            ctlWizardPage
            ctlWizardFooter
        End Enum

        ''' <summary>The colour of a dialog area: white headers, control-coloured content and footers.</summary>
        Public Shared Function ReturnGuideLineColor(style As PnuStyle) As Color
            Select Case style
                Case PnuStyle.Navigation, PnuStyle.ctlHeaderImage
                    Return Color.White
                Case PnuStyle.Actions, PnuStyle.ctlWizardFooter
                    Return SystemColors.ControlLight
                Case Else
                    Return SystemColors.Control
            End Select
        End Function
    End Class

    ''' <summary>A check box drawn with the host's glyphs.</summary>
    Public Class CtlGlyphCheck
        Inherits Infragistics.Win.UltraWinEditors.UltraCheckEditor
    End Class
End Namespace

Namespace Altalin.BIM.UI.Resources.Infragistics2009vol1
    Public NotInheritable Class UIFunctions
        ''' <summary>The settings the host's grids share: read-only layout, no grouping, no filtering.</summary>
        Public Shared Sub SetBasicGridLayoutProperties(layout As Infragistics.Win.UltraWinGrid.UltraGridLayout)
            layout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
            layout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            layout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.False
            layout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
            layout.GroupByBox.Hidden = True
        End Sub
    End Class
End Namespace

Namespace Altalin.BIM.UI.Resources
    ''' <summary>Fills a combo with the engine's entity types and reports the one chosen.</summary>
    Public Class EntityTypeUltraComboWrapper
        Private WithEvents _combo As Infragistics.Win.UltraWinGrid.UltraCombo
        Public Event EntityTypeChanged(EntityID As String)

        ''' <summary>Lists the entity types, by name when <paramref name="sortByName"/>, else by ID.</summary>
        Public Sub New(engine As Altalin.BIM.Engine.Engine, sortByName As Boolean, combo As Infragistics.Win.UltraWinGrid.UltraCombo)
            _combo = combo
            Dim types = engine.DesignModel.EntityTypeDictionary.Values.Cast(Of EntityType)()
            If sortByName Then types = types.OrderBy(Function(t) t.Name)
            _combo.DisplayMember = "Name"
            _combo.Items.Clear()
            _combo.Items.AddRange(types.ToArray())
        End Sub

        Public Function ReturnSelectedEntityID() As String
            Return TryCast(_combo.SelectedItem, EntityType)?.ID
        End Function

        Public Sub SetSelectedEntityID(entityID As String)
            _combo.SelectedItem = _combo.Items.Cast(Of EntityType)().FirstOrDefault(Function(t) t.ID = entityID)
        End Sub

        Private Sub _combo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _combo.SelectedIndexChanged
            RaiseEvent EntityTypeChanged(ReturnSelectedEntityID())
        End Sub
    End Class
End Namespace
