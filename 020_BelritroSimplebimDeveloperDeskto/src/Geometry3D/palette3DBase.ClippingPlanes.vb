Option Strict On
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl
    Implements Ribbon.IWithRibbonTab, IWithModuleConfiguration
    Private plane As Boolean

#Region "Clipping planes"
#Region "Clipping planes (configuration)"
    Private myViewportConfiguration As Dictionary(Of Integer, ViewportConfiguration)

#Region "Public interface"
    ''' <summary>
    ''' Adds new clipping plane on the scene.
    ''' </summary>
    ''' <param name="clippingPlaneID">Clipping plane ID</param>
    ''' <param name="clippingPlaneNormal">Clipping plane normal</param>
    ''' <param name="clippingPlanePoint">Clipping plane location poin</param>
    ''' <param name="unitName">Clipping plane location point unit name. It currently can be META units (no unit name specified ) METER, or MILIMETER.</param>
    ''' <param name="refresh">Force refresh the 3D scene</param>
    Public Sub AddClippingPlane(clippingPlaneID As String, clippingPlaneNormal As Vector3, clippingPlanePoint As Vector3, unitName As DimensionalUnitName, refresh As Boolean)
        ' The engine context is made current before any bucket or render call.
        Engine3D.MakeCurrent()

        Dim sourceUnit = New LengthUnit(unitName)

        ' Each coordinate goes through the model's ConvertLength with the caller's unit; the
        ' normal is a direction and is passed on unconverted.
        Dim translatedPoint = New Vector3(ConvertLength(clippingPlanePoint.X, sourceUnit, Me.Model.Units.LengthUnit), ConvertLength(clippingPlanePoint.Y, sourceUnit, Me.Model.Units.LengthUnit), ConvertLength(clippingPlanePoint.Z, sourceUnit, Me.Model.Units.LengthUnit))

        ' A zero normal defines no plane, so nothing is added, no tool is checked and nothing is
        ' rendered.
        If clippingPlaneNormal.X = 0 AndAlso clippingPlaneNormal.Y = 0 AndAlso clippingPlaneNormal.Z = 0 Then
            Return
        End If

        ' If the viewports reject the plane, the tools, the status and the scene stay as they
        ' were.
        If Not bucketManager.AddClippingPlane(0, String.Empty, clippingPlaneNormal, translatedPoint) Then
            Return
        End If

        bucketManager.ShowAllClippingPlaneFrames(0)

        ' The plane field is True only while the clipping tool is checked from here and is reset
        ' right after, so code that reacts to that Checked change runs with it set.
        plane = True
        ' Checking only when unchecked avoids raising a Checked change when the tool is already
        ' on; after an add, both tools are always checked.
        If Not ClippingPlanesTool.Checked Then
            ClippingPlanesTool.Checked = True
        End If
        plane = False

        If Not ClippingPlaneFramesTool.Checked Then
            ClippingPlaneFramesTool.Checked = True
        End If

        Status = StatusType.NotDefined

        ' Callers adding several planes can pass False and render once at the end.
        If refresh Then
            Engine3D.refresh()
        End If
    End Sub



    ''' <summary>
    ''' Get all clipping planes deffined on the scene.
    ''' </summary>
    ''' <param name="clippingPlaneList">A list where the method will store the required data</param>
    ''' <param name="unitName">Clipping plane location point unit name. It currently can be META units (no unit name specified ) METER, or MILIMETER.</param>
    ''' <returns>True if the clipping planes exist, false otherwise</returns>
    Public Function TryGetClippingPlanes(ByRef clippingPlaneList As List(Of ClippingPlane), unitName As DimensionalUnitName) As Boolean
        ' Once this succeeds the list is filled in model units, so a later False return can leave
        ' it holding unconverted points.
        If Not bucketManager.GetClippingPlanes(ClippingPlanes, clippingPlaneList) Then
            Return False
        End If

        Dim targetUnit = New LengthUnit(unitName)

        If targetUnit Is Nothing Then
            Return False
        End If

        If Me.Model.Units.LengthUnit Is Nothing Then
            Return False
        End If

        Dim modelLengthUnit = Me.Model.Units.LengthUnit

        If Not Core.Application.UnitUtility.CanConvertMeasureValue(modelLengthUnit, targetUnit) Then
            Return False
        End If

        ' Points are converted in place and normals are left as they are; for example, with a
        ' METER model and a MILIMETER target, 1.2 becomes 1200.
        For Each currentPlane In clippingPlaneList
            Dim newPoint = New Vector3(Core.Application.UnitUtility.ConvertMeasureValue(currentPlane.Location.X, modelLengthUnit, targetUnit), Core.Application.UnitUtility.ConvertMeasureValue(currentPlane.Location.Y, modelLengthUnit, targetUnit), Core.Application.UnitUtility.ConvertMeasureValue(currentPlane.Location.Z, modelLengthUnit, targetUnit))
            currentPlane.Location = newPoint
        Next

        Return True
    End Function

    ''' <summary>
    ''' Show frame of the clipping plane visualization on the scene.
    ''' </summary>
    ''' <param name="clippingPlaneID">Clipping plane ID</param>
    Public Sub ShowClippingPlaneFrame(clippingPlaneID As String)
        bucketManager.ShowClippingPlaneFrame(0, clippingPlaneID)
    End Sub

    ''' <summary>
    ''' Hide frame of the clipping plane visualization on the scene.
    ''' </summary>
    ''' <param name="clippingPlaneID">Clipping plane ID</param>
    Public Sub HideClippingPlaneFrame(clippingPlaneID As String)
        bucketManager.HideClippingPlaneFrame(0, clippingPlaneID)
    End Sub

#End Region
#End Region

#Region "Clipping planes (starting)"

#End Region
#End Region

#Region "Actor appearance"
#Region "Actor appearance (configuration)"


#End Region
#End Region

End Class
End Namespace
