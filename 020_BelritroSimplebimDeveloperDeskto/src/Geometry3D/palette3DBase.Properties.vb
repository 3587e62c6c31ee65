' Holds the state behind the 3D palette's ribbon toggles and passes changes on to the 3D engine,
' ribbon controls and Configuration. Most setters store a backing field. The clipping and
' ear-selection setters also drive Engine3D, the bucket manager and ribbon buttons, but only once
' ModelReady is True and the objects they need exist, and then they refresh the view. EarSelection
' compares the incoming mode with the old mode before storing it, so it can undo the effect of the
' mode being left. m_Loading lets callers set ClippingPlanes without loading or saving
' viewport-configuration planes.
Imports JalroNia.Core.Application
Imports JalroNia.Core.Libraries.DC.Application
Imports JalroNia.Core.Math
Imports JalroNia.Core.Runtime
Imports JalroNia.Core.Runtime.Execution
Imports JalroNia.Core.Runtime.Execution.Data
Imports Belritro.Simplebim.Developer.Core
Imports JalroNia.Core.DataCube
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements IWithRibbonTab, IWithModuleConfiguration

    Private m_BucketManager As BucketManager
    Private m_status As StatusType
    ''' <summary>
    ''' Backing field for ClippingPlanes; it keeps its old value when the setter runs with no
    ''' engine.
    ''' </summary>
    Private m_ClippingPlanes As Boolean
    Private m_MeasurementOn As Boolean
    Private m_ClippingPlanesShowHide As Boolean
    Private m_ear As Boolean
    ''' <summary>
    ''' Still holds the previous mode while the EarSelection setter runs, because it is assigned
    ''' last.
    ''' </summary>
    Private m_EarSelection As SelectionMode
    Private m_ProjecttionPerspective As Boolean
    Private m_RevealButton As RibbonToggleButton
    Private m_ModelReady As Boolean
    ''' <summary>
    ''' Ribbon options whose indexes 0, 1 and 2 stand for SELECTOBJECTS, ISOLATEOBJECTS and
    ''' REVEALOBJECTS.
    ''' </summary>
    Private m_EarSelectOptionSet As RibbonOptionSet
    ''' <summary>
    ''' When True, switching from isolation to plain selection keeps the isolation instead of
    ''' calling ShowAll.
    ''' </summary>
    Private m_KeepIsolation As Boolean
    Private m_RendererType As Renderer
    ''' <summary>
    ''' While True, the ClippingPlanes setter neither loads planes on enable nor saves them on
    ''' disable.
    ''' </summary>
    Private m_Loading As Boolean

#Region "Miscellaneous variables and overrides"
    ''' <summary>
    ''' Applies the global mouse mode to the engine and turns the reveal button on exactly when that
    ''' mode is Viewer; it does nothing before the model is ready or while Engine3D is Nothing.
    ''' </summary>
    Private Sub SetupViewportControl()
        If ModelReady Then
            If Engine3D IsNot Nothing Then
                Engine3D.SetMouseMode(ConfigurationObject.MouseModeValueGlobal)
                If m_RevealButton IsNot Nothing Then
                    m_RevealButton.IsOn = (ConfigurationObject.MouseModeValueGlobal = MouseModeType.Viewer)
                End If
            End If
        End If
    End Sub

    Protected Friend Property Engine3D As I3DComponent
        Get
            Return _engine3D
        End Get
        Set(ByVal value As I3DComponent)
            _engine3D = value
        End Set
    End Property

    ''' <summary>
    ''' Gates the engine and ribbon work in SetupViewportControl, ClippingPlanes and EarSelection;
    ''' while False, those setters only store their fields.
    ''' </summary>
    Protected Property ModelReady As Boolean
        Get
            Return m_ModelReady
        End Get
        Set(ByVal value As Boolean)
            m_ModelReady = value
        End Set
    End Property

    Protected Property RendererType As Renderer
        Get
            Return m_RendererType
        End Get
        Set(ByVal value As Renderer)
            m_RendererType = value
        End Set
    End Property
#End Region

#Region "Models"
    Public Property ModelPlayer As SingleModelPlayer
        Get
            Return _modelPlayer
        End Get
        Set(ByVal value As SingleModelPlayer)
            _modelPlayer = value
        End Set
    End Property

    ''' <summary>
    ''' The model view and model the palette shows: the WithEvents fields their change handlers
    ''' hang on.
    ''' </summary>
    Protected Property ModelView As Core.DataCube.DataModelView.ModelView
        Get
            Return _modelView
        End Get
        Set(ByVal value As Core.DataCube.DataModelView.ModelView)
            _modelView = value
        End Set
    End Property

    Protected Property Model As Core.DataCube.DataModel.Model
        Get
            Return _model
        End Get
        Set(ByVal value As Core.DataCube.DataModel.Model)
            _model = value
        End Set
    End Property
#End Region

#Region "Actions"

    Friend Property Status As StatusType
        Get
            Return m_status
        End Get
        Set(ByVal value As StatusType)
            m_status = value
        End Set
    End Property

#Region "Clipping planes"
    Protected Property ClippingPlanes As Boolean
        Get
            Return m_ClippingPlanes
        End Get
        Set(ByVal value As Boolean)
            ' Without an engine the new value is dropped, so the ClippingPlanes getter still
            ' returns the old one.
            If Engine3D IsNot Nothing Then
                m_ClippingPlanes = value
                ' Before the model and viewport configuration are ready, only the field changes
                ' and the engine is left untouched.
                If ModelReady Then
                    If _viewportsConfiguration IsNot Nothing Then
                        If value Then
                            Engine3D.EnableClippingPlanes(0)
                            ' The button is only written when it disagrees, so repeated sets leave
                            ' it alone.
                            If Not ClipButton.Checked Then
                                ClipButton.Checked = True
                            End If
                            If Not m_Loading Then
                                LoadClippingPlanesFromViewportConfigurationFromButtonClick()
                            End If
                        Else
                            If Not m_Loading Then
                                ' Saving comes before ClearClipping and DisableClippingPlanes, so
                                ' it runs while the clipping is still applied.
                                SaveClippingPlanesToViewportConfiguration(False)
                            End If
                            bucketManager.ClearClipping()
                            Engine3D.DisableClippingPlanes(0)
                            If ClipButton.Checked Then
                                ClipButton.Checked = False
                            End If
                        End If
                        ' Both the enable and disable paths end in one refresh so the view shows
                        ' the new clipping state.
                        Engine3D.Refresh()
                    End If
                End If
            End If
        End Set
    End Property

#End Region

#Region "Measurement tool"
#End Region

#Region "Ears (Selection, grouping, show/hide)"

    Protected Property Ear As Boolean
        Get
            Return m_ear
        End Get
        Set(ByVal value As Boolean)
            ' The setting is written only when Configuration already contains the key, while m_ear
            ' is updated either way.
            If Configuration.Contains("") Then
                If value Then
                    If EarSelection = SelectionMode.SELECTOBJECTS Then
                        Configuration.Add("", "")
                    ElseIf EarSelection = SelectionMode.ISOLATEOBJECTS Then
                        Configuration.Add("", "")
                    ElseIf EarSelection = SelectionMode.REVEALOBJECTS Then
                        Configuration.Add("", "")
                    End If
                Else
                    Configuration.Add("", "")
                End If
            End If
            m_ear = value
        End Set
    End Property

    Protected Property EarSelection As SelectionMode
        Get
            Return m_EarSelection
        End Get
        Set(ByVal value As SelectionMode)
            ' As in Ear, Configuration is only written when it already holds the key; the field is
            ' stored regardless.
            If Configuration.Contains("") Then
                If value = SelectionMode.SELECTOBJECTS Then
                    Configuration.Add("", "")
                ElseIf value = SelectionMode.ISOLATEOBJECTS Then
                    Configuration.Add("", "")
                ElseIf value = SelectionMode.REVEALOBJECTS Then
                    Configuration.Add("", "")
                End If
            End If
            ' Engine and ribbon work happens only when the model is ready, the option set exists
            ' and the mode actually changes; otherwise only m_EarSelection is updated.
            If ModelReady Then
                If m_EarSelectOptionSet IsNot Nothing Then
                    If value <> m_EarSelection Then
                        If value = SelectionMode.SELECTOBJECTS Then
                            m_EarSelectOptionSet.Options(0).Checked = True
                            ' EarSelection still returns the old mode here, so moving from
                            ' ISOLATEOBJECTS to SELECTOBJECTS calls ShowAll unless m_KeepIsolation
                            ' is set, and moving from REVEALOBJECTS calls OpaqueAll unless
                            ' Ghosted.
                            If EarSelection = SelectionMode.ISOLATEOBJECTS Then
                                If Not m_KeepIsolation Then
                                    bucketManager.ShowAll(Engine3D)
                                End If
                            End If
                            If EarSelection = SelectionMode.REVEALOBJECTS AndAlso Not Ghosted Then
                                bucketManager.OpaqueAll(Engine3D)
                            End If
                            Engine3D.Refresh()
                        ElseIf value = SelectionMode.ISOLATEOBJECTS Then
                            m_EarSelectOptionSet.Options(1).Checked = True
                            ' Entering isolation only needs to undo reveal's ghosting, and it
                            ' refreshes only in that case.
                            If EarSelection = SelectionMode.REVEALOBJECTS AndAlso Not Ghosted Then
                                bucketManager.OpaqueAll(Engine3D)
                                Engine3D.Refresh()
                            End If
                        ElseIf value = SelectionMode.REVEALOBJECTS Then
                            m_EarSelectOptionSet.Options(2).Checked = True
                            ' Leaving isolation for reveal always shows everything, without
                            ' checking m_KeepIsolation, and then ghosts all objects unless Ghosted
                            ' is already on.
                            If EarSelection = SelectionMode.ISOLATEOBJECTS Then
                                bucketManager.ShowAll(Engine3D)
                            End If
                            If Not Ghosted Then
                                bucketManager.GhostAll(Engine3D)
                            End If
                            Engine3D.Refresh()
                        End If
                    End If
                End If
            End If
            m_EarSelection = value
        End Set
    End Property
#End Region

#Region "Perspective/orthogonal mode"
    Protected Property ProjecttionPerspective As Boolean
        Get
            Return m_ProjecttionPerspective
        End Get
        Set(ByVal value As Boolean)
            ' Only records the projection choice in Configuration when the key exists and stores
            ' the field; no engine call is made here.
            If Configuration.Contains("") Then
                If value Then
                    Configuration.Add("", "")
                Else
                    Configuration.Add("", "")
                End If
            End If
            m_ProjecttionPerspective = value
        End Set
    End Property
#End Region
#End Region

#Region "Area selection"

#End Region

End Class
End Namespace
