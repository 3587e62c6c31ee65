' Gives each IFC grid row a 2D reference-geometry actor built from the 2D geometry of the rows it
' references through the FaceExtrusions, FacePolygons and WireExtrusions relations. Both Apply
' overloads lead to AssignAxisGeometry, which gathers leaf nodes for each grid row into one new
' branch node through ApplyAxis2D. Grids that gather nothing are skipped. When an identical branch
' node already exists in the model's 2D node set, a new actor wraps that existing node. Otherwise
' the new node is wrapped, and the transformation of the grid's first 3D actor is copied when
' there is one.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers

Namespace Lorrevan.Developer.Core.Modules.IFC4Layers

    Public Class IFCGridAssignAxisGeometry
        Implements ITemplateModule

        Public ReadOnly Property Guid As System.Guid Implements ITemplateModule.Guid
            Get
                Return New System.Guid("{a03b3f4e-7740-4979-b0ec-4bf3a7eb0a64}")
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ITemplateModule.Name
            Get
                Return "Override grid axes"
            End Get
        End Property

        Public ReadOnly Property Description As String Implements ITemplateModule.Description
            Get
                Return "Assign reference geometry 2D to grid axes in Revit."
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements ITemplateModule.Enabled
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Image As Bitmap Implements ITemplateModule.Image
            Get
                Return Nothing
            End Get
        End Property


        Public Sub Apply(modelView As ModelView) Implements Layers.ITemplateModule.Apply
            AssignAxisGeometry(modelView.Model)
        End Sub

        ''' <summary>
        ''' This method will find the grid axes and apply 2D representation of grid axis to 3D if present.
        ''' </summary>
        Friend Sub Apply(model As DataModel.Model)
            AssignAxisGeometry(model)
        End Sub

        Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule.ModelViewChanged
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule.ReferenceGeometryChanged
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Each grid row that yields leaves gets one new actor in the model's 2D actor collection,
        ''' and that actor's key is added to the row's 2D actor list.
        ''' </summary>
        Private Sub AssignAxisGeometry(model As DataModel.Model)
            Dim gridTable As DataModel.Table = model.Tables.Item(Libraries.IFC4.Identities.GetEntityIdentityKey("IfcGrid"))
            Dim model2D As ReferenceGeometry2D = model.ReferenceGeometry2D

            For Each gridRow In gridTable.Rows
                ' A fresh branch node for each grid row; the three calls below append to it in
                ' relation order.
                Dim gridAxis2D = New Geometry2DBranchNode(model2D)
                ApplyAxis2D(model, gridRow, gridAxis2D, "FaceExtrusions")
                ApplyAxis2D(model, gridRow, gridAxis2D, "FacePolygons")
                ApplyAxis2D(model, gridRow, gridAxis2D, "WireExtrusions")

                ' A count of zero means no referenced row had 2D actors with leaves, so no empty
                ' actor is created.
                If Not gridAxis2D.Count > 0 Then
                    Continue For
                End If

                Dim existingAxis2DNode As Geometry2DNodeBase = Nothing
                Dim actor2D As Actor2D = Nothing
                Dim actor3D As Actor3D = Nothing

                ' Called after all three relations have appended their children, so the hash
                ' covers the complete child set before the identical-node lookup.
                gridAxis2D.UpdateIsIdenticalHash()
                ' Only the first 3D actor key is used. With no keys, actor3D stays Nothing and no
                ' transformation is copied later.
                If gridRow.ReferenceGeometry3D.ActorKeys.Any Then
                    model.ReferenceGeometry3D.Actors.TryGetActor(gridRow.ReferenceGeometry3D.ActorKeys.First, actor3D)
                End If

                ' On a branch-node match, the freshly built gridAxis2D is dropped and the existing
                ' node goes under a new actor, and no 3D transformation is copied on this path. A
                ' match that is not a branch node falls through to the normal path.
                If model2D.Nodes.TryGetIdenticalNode(gridAxis2D, existingAxis2DNode) Then
                    If TypeOf existingAxis2DNode Is Geometry2DBranchNode Then
                        actor2D = model2D.Actors.CreateActor
                        model2D.Actors.Add(actor2D)
                        DirectCast(actor2D.TopNode, Geometry2DBranchNode).AddChildNode(DirectCast(existingAxis2DNode, Geometry2DBranchNode))
                        gridRow.ReferenceGeometry2D.AddActor(actor2D.Key)
                        Continue For
                    End If
                End If

                actor2D = model2D.Actors.CreateActor
                model2D.Actors.Add(actor2D)

                DirectCast(actor2D.TopNode, Geometry2DBranchNode).AddChildNode(gridAxis2D)

                ' A grid with no 3D actor, or whose 3D top node has no transformation, leaves the
                ' 2D actor's transformation as created.
                If Not actor3D Is Nothing Then
                    If Not actor3D.TopNode.Transformation Is Nothing Then
                        actor2D.TopNode.Transformation = actor3D.TopNode.Transformation
                    End If
                End If

                gridRow.ReferenceGeometry2D.AddActor(actor2D.Key)

            Next

        End Sub

        ''' <summary>
        ''' Appends to axisNode every leaf of every 2D actor of every row referenced under
        ''' relationName. For example, two referenced rows, each with one actor of three leaves, add
        ''' six children. A relation that yields no rows, or a row with no actors, adds nothing.
        ''' </summary>
        Private Sub ApplyAxis2D(model As DataModel.Model, row As DataModel.Row, axisNode As Geometry2DBranchNode, relationName As String)
            Dim fpObjekty As RowCollection = Nothing
            If row.Helper.TryGetReferencedRows(relationName, fpObjekty) Then

                For Each fp In fpObjekty

                    Dim ListOfPD As List(Of Actor2D) = Nothing

                    If ActorHelper.TryGetActors(fp, model, ListOfPD) Then

                        For Each PD In ListOfPD

                            Dim leaves = PD.TopNode.GetLeafNoddes

                            For Each leaf In leaves

                                Dim pdLeaf As Geometry2DLeafNode

                                pdLeaf = leaf

                                axisNode.AddChildNode(pdLeaf)

                            Next

                        Next

                    End If
                Next
            End If
        End Sub

    End Class

End Namespace
