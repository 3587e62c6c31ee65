' Offers six drop targets that turn a drag onto one of its buttons into a selection or isolation
' change on the attached palette. Each button's DragEnter and DragDrop handlers pass the matching
' VisualizationType to the palette, and pushSelection and releaseSelection swap the button's look
' and tooltip while the drag hovers over it. The _focus flag sets the timing. When it is set, the
' palette applies the change as soon as the drag enters a button, and applySelection is called
' when the drag leaves. When it is cleared, the change is applied only on drop. initialize must
' supply the palette before any drag reaches the buttons.
Option Strict On
Imports Belritro.Simplebim.Developer.Desktop.Players

Namespace Geometry3D
Partial Public Class LandingZone

    ''' <summary>
    ''' Every drag handler dereferences this, so it must be set through initialize before the first
    ''' drag and is Nothing again after releaseControl.
    ''' </summary>
    Private _palette As palette3DBase
    ''' <summary>
    ''' True means the palette is updated on DragEnter and DragLeave. False means it is updated only
    ''' on DragDrop.
    ''' </summary>
    Private _focus As Boolean
    ''' <summary>
    ''' Holds the appearance of the single button currently hovered, so only one button can be
    ''' highlighted at a time; pushSelection fills it and releaseSelection puts it back.
    ''' </summary>
    Private previousAppearance As Infragistics.Win.AppearanceBase

    ''' <summary>
    ''' Landingzone setup
    ''' </summary>
    Public Sub New(ByVal player As CubePlayer)
        MyBase.New()
        ' Starts in live-preview mode until unfreeze is called with False.
        Me._focus = True
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must run after InitializeComponent, because the child controls only exist once the
        ' designer code has created them.
        player.ImageCustomizer.OverrideControlImages(Me.Controls)
    End Sub


    ''' <summary>
    ''' Release landing zone controls
    ''' </summary>
    Friend Sub releaseControl()
        ' Setting the WithEvents button fields to Nothing also detaches their Handles-bound
        ' handlers, so no drag event reaches this class after the call.
        Me._palette = Nothing
        Me._isolate.AllowDrop = False
        Me._isolate = Nothing
        Me._select.AllowDrop = False
        Me._select = Nothing
        Me._isolatePlus.AllowDrop = False
        Me._isolatePlus = Nothing
        Me._isolateMinus.AllowDrop = False
        Me._isolateMinus = Nothing
        Me._selectMinus.AllowDrop = False
        Me._selectMinus = Nothing
        Me._selectPlus.AllowDrop = False
        Me._selectPlus = Nothing
        Me.AllowDrop = False
    End Sub

    ''' <summary>
    ''' Initializes a landing zone with a palette component
    ''' </summary>
    Friend Sub initialize(ByRef palette As palette3DBase)
        ' Only the reference is stored; ByRef has no further effect because the parameter is not
        ' reassigned.
        Me._palette = palette
    End Sub

    ''' <summary>
    ''' Switch off stickyness of landing zone
    ''' </summary>
    Friend Sub unfreeze(ByVal focus As Boolean)
        ' Passing False moves the palette update from hover time to drop time; passing True
        ' restores the live preview.
        Me._focus = focus
    End Sub

#Region "Drag/Drop operations"

    Private Sub setSelection_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _select.DragEnter
        ' Link is the only effect offered, so the drag source sees every button as a valid target.
        e.Effect = DragDropEffects.Link
        ' With focus set, the palette shows the result immediately, before anything is dropped.
        If Me._focus Then
            Me._palette.ApplyDropVisualization(VisualizationType.setSelection, e)
        End If
        ' Highlighting runs in both modes, so the user always sees which button is under the
        ' cursor.
        Me.pushSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
    End Sub

    Private Sub setIsolation_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _isolate.DragEnter
        e.Effect = DragDropEffects.Link
        If Me._focus Then
            Me._palette.ApplyDropVisualization(VisualizationType.setIsolation, e)
        End If
        Me.pushSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
    End Sub

    Private Sub removeFromIsolation_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _isolateMinus.DragEnter
        e.Effect = DragDropEffects.Link
        If Me._focus Then
            Me._palette.ApplyDropVisualization(VisualizationType.removeFromIsolation, e)
        End If
        Me.pushSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
    End Sub

    Private Sub addToIsolation_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _isolatePlus.DragEnter
        e.Effect = DragDropEffects.Link
        If Me._focus Then
            Me._palette.ApplyDropVisualization(VisualizationType.addToIsolation, e)
        End If
        Me.pushSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
    End Sub

    Private Sub addToSelection_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _selectPlus.DragEnter
        e.Effect = DragDropEffects.Link
        If Me._focus Then
            Me._palette.ApplyDropVisualization(VisualizationType.addToSelection, e)
        End If
        Me.pushSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
    End Sub

    Private Sub removeFromSelection_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _selectMinus.DragEnter
        e.Effect = DragDropEffects.Link
        If Me._focus Then
            Me._palette.ApplyDropVisualization(VisualizationType.removeFromSelection, e)
        End If
        Me.pushSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
    End Sub

    'Drop functions

    Private Sub setSelection_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _select.DragDrop
        Const selection As VisualizationType = VisualizationType.setSelection
        ' The appearance is restored before the zone is hidden, so the button looks normal the
        ' next time the zone is shown.
        Me.releaseSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
        Me.Hide()
        ' With focus set, the change was already applied on DragEnter, so it is only applied here
        ' in drop-only mode, which avoids doing it twice.
        If Not Me._focus Then
            Me._palette.ApplyDropVisualization(selection, e)
        End If
    End Sub

    Private Sub setIsolation_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _isolate.DragDrop
        Const isolation As VisualizationType = VisualizationType.setIsolation
        Me.releaseSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
        Me.Hide()
        If Not Me._focus Then
            Me._palette.ApplyDropVisualization(isolation, e)
        End If
    End Sub

    Private Sub removeFromIsolation_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _isolateMinus.DragDrop
        Const removeFromIsolation As VisualizationType = VisualizationType.removeFromIsolation
        Me.releaseSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
        Me.Hide()
        If Not Me._focus Then
            Me._palette.ApplyDropVisualization(removeFromIsolation, e)
        End If
    End Sub

    Private Sub removeFromSelection_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _selectMinus.DragDrop
        Const removeFromSelection As VisualizationType = VisualizationType.removeFromSelection
        Me.releaseSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
        Me.Hide()
        If Not Me._focus Then
            Me._palette.ApplyDropVisualization(removeFromSelection, e)
        End If
    End Sub

    Private Sub addToSelection_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _selectPlus.DragDrop
        Const addToSelection As VisualizationType = VisualizationType.addToSelection
        Me.releaseSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
        Me.Hide()
        If Not Me._focus Then
            Me._palette.ApplyDropVisualization(addToSelection, e)
        End If
    End Sub

    Private Sub addToIsolation_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _isolatePlus.DragDrop
        Const addToIsolation As VisualizationType = VisualizationType.addToIsolation
        Me.releaseSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
        Me.Hide()
        If Not Me._focus Then
            Me._palette.ApplyDropVisualization(addToIsolation, e)
        End If
    End Sub

#End Region
#Region "Buttons push/pop/release"

    Private Sub button_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _select.DragLeave, _isolate.DragLeave, _selectPlus.DragLeave, _selectMinus.DragLeave, _isolatePlus.DragLeave, _isolateMinus.DragLeave
        ' In live mode this reverts the preview made on DragEnter, because the drag left without
        ' dropping.
        If Me._focus Then
            Me._palette.applySelection()
        End If
        Me.releaseSelection(DirectCast(sender, Infragistics.Win.Misc.UltraButton))
    End Sub

    Private Sub pushSelection(ByVal button As Infragistics.Win.Misc.UltraButton)
        ' The tooltip tells the user what the hovered button will do.
        Me.uttmDrpzone.ShowToolTip(button, True)
        ' The current appearance is saved before it is replaced, because releaseSelection restores
        ' it from this field.
        Me.previousAppearance = button.Appearance
        ' After this assignment, Appearance and HotTrackAppearance are the same object, so the
        ' lines below change the hot-track appearance itself.
        button.Appearance = button.HotTrackAppearance
        With button
            ' The image and its alignment are copied over so the icon stays in place while the
            ' hover highlight is shown.
            .Appearance.Image = Me.previousAppearance.Image
            .Appearance.ImageVAlign = Me.previousAppearance.ImageVAlign
            .Appearance.ImageHAlign = Me.previousAppearance.ImageHAlign
        End With
    End Sub

    Private Sub releaseSelection(ByVal button As Infragistics.Win.Misc.UltraButton)
        Me.uttmDrpzone.HideToolTip()
        ' This restores the appearance saved in pushSelection, so it relies on a DragEnter on a
        ' button having run first.
        button.Appearance = DirectCast(Me.previousAppearance, Infragistics.Win.Appearance)

    End Sub

#End Region

End Class
End Namespace
