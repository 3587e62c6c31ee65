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
        ''' <summary>The settings the host's grids share: no rows added or deleted, no filtering, no group-by box.</summary>
        Public Shared Sub SetBasicGridLayoutProperties(layout As Infragistics.Win.UltraWinGrid.UltraGridLayout)
            layout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
            layout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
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

        ''' <summary>Lists the entity types (name, ID), by name when <paramref name="sortByName"/>, else by ID.</summary>
        Public Sub New(engine As Altalin.BIM.Engine.Engine, sortByName As Boolean, combo As Infragistics.Win.UltraWinGrid.UltraCombo)
            _combo = combo
            Dim table As New DataTable("EntityType")
            table.Columns.Add("Name", GetType(String))
            table.Columns.Add("ID", GetType(String))
            Dim types = engine.DesignModel.EntityTypeDictionary.Values.Cast(Of EntityType)()
            If sortByName Then types = types.OrderBy(Function(t) t.Name)
            For Each t In types
                table.Rows.Add(t.Name, t.ID)
            Next
            _combo.DataSource = table
        End Sub

        Public Function ReturnSelectedEntityID() As String
            Dim row = TryCast(_combo.Value, DataRowView)
            Return If(row Is Nothing, Nothing, CStr(row("ID")))
        End Function

        Public Sub SetSelectedEntityID(entityID As String)
            _combo.SelectedRow = _combo.Rows.FirstOrDefault(Function(r) CStr(DirectCast(r.ListObject, DataRowView)("ID")) = entityID)
        End Sub

        Private Sub _combo_ValueChanged(sender As Object, e As EventArgs) Handles _combo.ValueChanged
            RaiseEvent EntityTypeChanged(ReturnSelectedEntityID())
        End Sub
    End Class
End Namespace
