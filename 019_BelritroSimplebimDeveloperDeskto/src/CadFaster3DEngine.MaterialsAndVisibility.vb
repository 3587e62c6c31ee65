' Applies materials and visibility to actors by id. Each actor is drawn either as a 3D component
' or as named grid lines in a viewport. Each public method first calls TryGetComponent and, if
' that succeeds, acts on the component and then calls ReleaseComponent. Otherwise it falls back to
' TryGetViewportComponentNames and acts on each grid line it returns. Per-feature materials find
' feature names through CadFasterBridge.LeafNodesByActor or _nodeIndexMap. The collection overload
' of setVisibility hides every in-scope actor before showing the requested ones.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports WebStep

Partial Public Class CadFaster3DEngine
    Implements I3DComponent
    Implements ICF_NotificationEvent
    Implements ICF_Notification

#Region "Private Methods"

#Region "3D Component - Color"

    ''' <summary>
    ''' Only the component path is tried, so an actor drawn as grid lines is left unchanged here.
    ''' </summary>
    Public Sub setMaterialToAllFeatures(id As Integer, material As Double()) Implements I3DComponent.setMaterialToAllFeatures
        Dim component As WebStep.ICF_3dComponent = Nothing

        If TryGetComponent(id, component) Then
            ApplyMaterialToFeatures(component, id, material)
            ReleaseComponent(component)
        End If
    End Sub

    Private Sub ApplyMaterialToFeatures(component As WebStep.ICF_3dComponent, id As Integer, material As Double())
        Dim featureMap As Dictionary(Of Integer, List(Of Geometry3DNodeBase)) = Nothing

        ' LeafNodesByActor takes priority over _nodeIndexMap. Each of its keys becomes the feature
        ' name, so key 3 is passed as "3".
        If CadFasterBridge.LeafNodesByActor.TryGetValue(id, featureMap) Then
            For Each feature In featureMap
                component.changeFeatureMaterial(feature.Key.ToString(), material, Nothing, 0.0, 0.0, 0.0, 1)
            Next
        Else
            Dim nodeIndices As Dictionary(Of Geometry3DNodeBase, Integer) = Nothing
            If _nodeIndexMap.TryGetValue(id, nodeIndices) Then
                ' With zero or one node indices, the whole component also gets the material with
                ' flag 1. The loop below still runs for any single index.
                If nodeIndices.Count < 2 Then
                    component.setMaterial(material, 1)
                End If
                For Each featureIndex In nodeIndices.Values
                    component.changeFeatureMaterial(featureIndex.ToString(), material, Nothing, 0.0, 0.0, 0.0, 1)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' A component takes the material with a flag chosen by override. Grid lines take the given
    ''' material when override is True and a fixed black default when it is False.
    ''' </summary>
    Public Sub setMaterialOverride(id As Integer, material As Double(), override As Boolean) Implements I3DComponent.setMaterialOverride
        Dim component As WebStep.ICF_3dComponent = Nothing
        Dim lineNames As HashSet(Of String) = Nothing
        Dim grid As WebStep.ICF_Grid = Nothing

        If TryGetComponent(id, component) Then
            ApplyComponentMaterial(component, material, override)
            ReleaseComponent(component)
            Return
        End If

        If TryGetViewportComponentNames(id, grid, lineNames) Then
            Dim black As Color = Color.Black
            ' Entries 3 to 5 hold black's R, G and B divided by 255. VB's / operator divides in
            ' floating point, so each one is 0.
            Dim defaultMaterial As Double() = New Double() {0.0, 0.0, 0.0, Convert.ToSingle(black.R / 255), Convert.ToSingle(black.G / 255), Convert.ToSingle(black.B / 255), 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, -1044736.0, 0.5}

            For Each lineName In lineNames
                If override Then
                    ' Entries 0 to 2 of the material are also passed as separate Single values.
                    ' The array therefore needs at least three entries, or indexing throws.
                    grid.setGridLineMaterial(lineName, material, Convert.ToSingle(material(0)), Convert.ToSingle(material(1)), Convert.ToSingle(material(2)))
                Else
                    grid.setGridLineMaterial(lineName, defaultMaterial, Convert.ToSingle(defaultMaterial(0)), Convert.ToSingle(defaultMaterial(1)), Convert.ToSingle(defaultMaterial(2)))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Turns the Boolean into the integer flag that setMaterial takes: 1 when override is True, 0
    ''' when it is False.
    ''' </summary>
    Private Sub ApplyComponentMaterial(component As WebStep.ICF_3dComponent, material As Double(), override As Boolean)
        If override Then
            component.setMaterial(material, 1)
        Else
            component.setMaterial(material, 0)
        End If
    End Sub

    ''' <summary>
    ''' Per-node materials win. Material2D is used only when NodeTofeatureMaterialsMap is Nothing or
    ''' empty. In both branches, the first matched material is also set on the whole component with
    ''' flag 0.
    ''' </summary>
    Private Sub ApplyActorMaterials(id As Integer, component As WebStep.ICF_3dComponent, materials As ActorMaterials)
        Dim nodeMaterials As Dictionary(Of Geometry3DNodeBase, Double()) = materials.NodeTofeatureMaterialsMap
        Dim firstMaterial As Boolean = True

        If nodeMaterials IsNot Nothing AndAlso nodeMaterials.Count > 0 Then
            Dim featureMap As Dictionary(Of Integer, List(Of Geometry3DNodeBase)) = Nothing

            If CadFasterBridge.LeafNodesByActor.TryGetValue(id, featureMap) Then
                For Each feature In featureMap
                    Dim featureMaterial As Double() = Nothing
                    ' Only the first node of each feature's list is looked up. Other nodes in the
                    ' list are ignored, and an empty list would throw ArgumentOutOfRangeException.
                    If nodeMaterials.TryGetValue(feature.Value(0), featureMaterial) Then
                        If firstMaterial Then
                            component.setMaterial(featureMaterial, 0)
                            firstMaterial = False
                        End If
                        component.changeFeatureMaterial(feature.Key.ToString(), featureMaterial, Nothing, 0.0, 0.0, 0.0, 1)
                    End If
                Next
            Else
                Dim nodeIndices As Dictionary(Of Geometry3DNodeBase, Integer) = Nothing
                If _nodeIndexMap.TryGetValue(id, nodeIndices) Then
                    If nodeMaterials.Count < 2 Then
                        For Each nodeMaterial In nodeMaterials.Values
                            component.setMaterial(nodeMaterial, 0)
                            Exit For
                        Next
                    Else
                        For Each entry In nodeMaterials
                            Dim featureIndex As Integer = 0
                            ' A node missing from nodeIndices is skipped. It also does not use up
                            ' the first-material slot, so the first node that does match supplies
                            ' the component-wide material.
                            If nodeIndices.TryGetValue(entry.Key, featureIndex) Then
                                If firstMaterial Then
                                    component.setMaterial(entry.Value, 0)
                                    firstMaterial = False
                                End If
                                component.changeFeatureMaterial(featureIndex.ToString(), entry.Value, Nothing, 0.0, 0.0, 0.0, 1)
                            End If
                        Next
                    End If
                End If
            End If
        ElseIf materials.Material2D IsNot Nothing Then
            ' Material2D is applied with flag 1, unlike the per-node materials, which use 0 at
            ' component level.
            component.setMaterial(materials.Material2D, 1)
        End If
    End Sub

#End Region

#Region "3D Component - Visibility"

    ''' <summary>
    ''' A component found by id takes precedence. The grid lines are used only when no component
    ''' exists for the id.
    ''' </summary>
    Public Sub setVisibility(id As Integer, visible As Boolean) Implements I3DComponent.setVisibility
        Dim component As WebStep.ICF_3dComponent = Nothing
        Dim lineNames As HashSet(Of String) = Nothing
        Dim grid As WebStep.ICF_Grid = Nothing

        If TryGetComponent(id, component) Then
            SetComponentVisible(component, visible)
            ReleaseComponent(component)
            Return
        End If

        If TryGetViewportComponentNames(id, grid, lineNames) Then
            For Each lineName In lineNames
                SetGridLineVisible(grid, lineName, visible)
            Next
        End If
    End Sub

    Private Sub SetComponentVisible(component As WebStep.ICF_3dComponent, visibile As Boolean)
        If visibile Then
            ' setVisible takes a UShort, so the Boolean becomes 1US or 0US.
            component.setVisible(1US)
        Else
            component.setVisible(0US)
        End If
    End Sub

    ''' <summary>
    ''' The string is a grid-line name from the set that TryGetViewportComponentNames fills.
    ''' </summary>
    Private Sub SetGridLineVisible(ByRef grid As WebStep.ICF_Grid, [char] As String, visibile As Boolean)
        If visibile Then
            grid.showGridLine([char])
        Else
            grid.hideGridLine([char])
        End If
    End Sub

    ''' <summary>
    ''' Replaces the visible set rather than adding to it. Every in-scope actor of the active model
    ''' view is hidden first, then each id in ids is shown.
    ''' </summary>
    Public Sub setVisibility(ids As ActorKeyValueCollection) Implements I3DComponent.setVisibility

        For Each id In _hostPalette.ModelPlayer.ActiveModelView.ModelView.InScopeActors
            Dim com As WebStep.ICF_3dComponent = Nothing
            Dim gli As HashSet(Of String) = Nothing
            Dim agrid As WebStep.ICF_Grid = Nothing

            If TryGetComponent(id, com) Then
                SetComponentVisible(com, False)
                ReleaseComponent(com)
            ElseIf TryGetViewportComponentNames(id, agrid, gli) Then
                For Each chars In gli
                    SetGridLineVisible(agrid, chars, False)
                Next

            End If
        Next


        ' This loop runs after the hide pass, so an id that is both in scope and in ids ends up
        ' visible. An id outside the scope is shown as well.
        For Each id In ids
            Dim component As WebStep.ICF_3dComponent = Nothing
            Dim hs As HashSet(Of String) = Nothing
            Dim grid As WebStep.ICF_Grid = Nothing

            If TryGetComponent(id, component) Then
                SetComponentVisible(component, True)
                ReleaseComponent(component)
            ElseIf TryGetViewportComponentNames(id, grid, hs) Then
                For Each chars In hs
                    SetGridLineVisible(grid, chars, True)
                Next

            End If
        Next


    End Sub

    ''' <summary>
    ''' Only shows the given ids and leaves every other actor as it was, unlike the collection
    ''' overload of setVisibility.
    ''' </summary>
    Public Sub addToVisibility(ids As ActorKeyValueCollection) Implements I3DComponent.addToVisibility
        For Each id In ids
            Dim com As WebStep.ICF_3dComponent = Nothing
            Dim gli As HashSet(Of String) = Nothing
            Dim agrid As WebStep.ICF_Grid = Nothing

            If TryGetComponent(id, com) Then
                SetComponentVisible(com, True)
                ReleaseComponent(com)
            ElseIf TryGetViewportComponentNames(id, agrid, gli) Then
                For Each chars In gli
                    SetGridLineVisible(agrid, chars, True)
                Next

            End If
        Next
    End Sub

    ''' <summary>
    ''' Hides just the given ids, following the same component-then-grid-line lookup as
    ''' addToVisibility.
    ''' </summary>
    Public Sub removeFromVisibility(ids As ActorKeyValueCollection) Implements I3DComponent.removeFromVisibility
        For Each id In ids
            Dim com As WebStep.ICF_3dComponent = Nothing
            Dim gli As HashSet(Of String) = Nothing
            Dim agrid As WebStep.ICF_Grid = Nothing

            If TryGetComponent(id, com) Then
                SetComponentVisible(com, False)
                ReleaseComponent(com)
            ElseIf TryGetViewportComponentNames(id, agrid, gli) Then
                For Each chars In gli
                    SetGridLineVisible(agrid, chars, False)
                Next
            End If
        Next
    End Sub

#End Region

#Region "3D Component - Rendering and SelectBility"


#End Region


#End Region


End Class
