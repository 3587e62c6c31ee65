' Shared helpers for bounded prism models that turn an outline with openings into a 3D actor and
' find the objects a row aggregates. Geometry is built in two stages: an extruded polygon is
' created inside the owl model, then that instance is read back as an actor.
Option Strict On
Option Explicit On
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Lorrevan.Developer.Core.DataCube.Query

Namespace Global.Belritro.Lorrevan.Editor.Core.Common.BoundedPrismModel
    Public Class PrismHelpers
        ''' <summary>
        ''' The private constructor stops instantiation, so the class is used only through its
        ''' shared functions.
        ''' </summary>
        Private Sub New()

        End Sub
        Friend Shared Function TryCreateGeometry(model As Simplebim.Developer.Core.DataCube.DataModel.Model,
                                        owlModel As Long,
                                        decimals As Integer,
                                        extrusionLength As Double,
                                        points As Double(),
                                        openings As Double(),
                                        openingSizes As Long(),
                                        ByRef actor As Simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D) As Boolean
            ' Normals are requested only when the model's reference geometry already stores them,
            ' so the new actor matches the existing vertex format.
            Dim withVertexNormals As Boolean = model.ReferenceGeometry3D.VerticesHaveNormals
            Dim centerPointZ As Double
            Dim distZ As Double = 0
            Dim actorId As Long = 0
            ' The actor is read only after extrusion succeeds; a failure in either stage returns
            ' False.
            If Simplebim.Developer.Core.DataCube.DataModel.Helpers.ActorHelper.TryCreateExtrudedPolygonWithOpenings(owlModel, String.Empty, withVertexNormals, extrusionLength, points, openings, openingSizes, True, False, centerPointZ, distZ, actorId) Then
                If Simplebim.Developer.Core.DataCube.DataModel.Helpers.ActorHelper.TryGetActorFromInstance(actorId, owlModel, model, decimals, withVertexNormals, actor) Then
                    Return True
                End If
            End If

            Return False
        End Function
        Public Shared Function TryGetContainedObjects(row As Simplebim.Developer.Core.DataCube.DataModel.Row,
                                                ByRef containedObjects As Simplebim.Developer.Core.DataCube.Query.RowCollection) As Boolean
            ' An empty collection counts as failure, although containedObjects may still have been
            ' assigned.
            If row.Helper.TryGetReferencedRows(Rel.IfcRelAggregates_objects, containedObjects) Then
                If containedObjects.Count > 0 Then
                    Return True
                End If
            End If

            Return False
        End Function

    End Class

End Namespace
