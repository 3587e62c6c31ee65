' Switches clipping planes, measurement, area selection and highlight selection for the 3D
' palette. Each change is applied to the engine and the result is recorded in a backing field or
' in ConfigurationObject. The engine is touched only when it exists, and the property setters also
' need ModelReady and the matching tool.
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

' Members of palette3DBase.Properties from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' With no engine, the set is ignored entirely and the getter keeps returning the old value.
    ''' With an engine, the value is stored even when the model is not ready or there is no
    ''' ClipButton; in those cases the planes are simply not shown or hidden.
    ''' </summary>
    Protected Property ClippingPlanesShowHide As Boolean
        Get
            Return m_ClippingPlanesShowHide
        End Get
        Set(ByVal value As Boolean)
            If Engine3D IsNot Nothing Then
                If ModelReady Then
                    If ClipButton IsNot Nothing Then
                        If value Then
                            m_BucketManager.ShowClippingPlanes(0)
                        Else
                            m_BucketManager.HideClippingPlanes(0)
                        End If
                        Engine3D.Refresh()
                    End If
                End If
                m_ClippingPlanesShowHide = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' starts or stops measurement tools and syncs state on buttons
    ''' </summary>
    ''' <returns>True if measurement is on, otherwise false.</returns>
    Protected Property MeasurementOn As Boolean
        Get
            Return m_MeasurementOn
        End Get
        Set(ByVal value As Boolean)
            ' Uses the same gating as ClippingPlanesShowHide. The start or end trigger goes out
            ' through EngineButtonEvent, and only then is m_MeasurementOn updated.
            If Engine3D IsNot Nothing Then
                If ModelReady Then
                    If MeasurementTool IsNot Nothing Then
                        If value Then
                            EngineButtonEvent(TriggerType.measurementStart, 0, Nothing, String.Empty)
                        Else
                            EngineButtonEvent(TriggerType.measurementEnd, 0, Nothing, String.Empty)
                        End If
                        Engine3D.Refresh()
                    End If
                End If
                m_MeasurementOn = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Enabling clears the engine selection, pushes that empty selection into the buckets and
    ''' refreshes before area selection is turned on, so area selection starts from nothing. The
    ''' configuration flag is written even when there is no engine.
    ''' </summary>
    Friend Sub SetAreaSelection(ByVal enabled As Boolean)
        If Engine3D IsNot Nothing Then
            If enabled Then
                Status = StatusType.AreaSelection
                Engine3D.ClearSelection()
                UpdateSelection(True)
                m_BucketManager.SyncSelection(Engine3D)
                Engine3D.Refresh()
                Engine3D.TurnAreaSelectionOn()
            Else
                Status = StatusType.NotDefined
                Engine3D.TurnAreaSelectionOff()
            End If
        End If
        ConfigurationObject.AreaSelection = enabled
    End Sub

    ''' <summary>
    ''' Only disabling clears and resyncs the selection. Enabling just records the flag.
    ''' </summary>
    Private Sub SetHighlightSelection(ByVal enabled As Boolean)
        If Engine3D IsNot Nothing Then
            If Not enabled Then
                Engine3D.ClearSelection()
                UpdateSelection(True)
                m_BucketManager.SyncSelection(Engine3D)
                Engine3D.Refresh()
            End If
        End If
        ConfigurationObject.HighlightSelection = enabled
    End Sub

End Class
End Namespace
