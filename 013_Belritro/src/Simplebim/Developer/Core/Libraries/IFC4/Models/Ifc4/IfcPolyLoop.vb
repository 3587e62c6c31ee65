Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''The entity IfcPolyLoop is a subtype of IfcLoop. It is used to represent a loop, which contains its vertices described as IfcCartesianPoint entities, and defines the connectivity (sequence) between the vertex points. This entity must be used within a face bound entity, i.e., within IfcFaceBound or its subtypes.
    ''' </summary>
    Public Class IfcPolyLoop
        Inherits IfcLoop


        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Constructors --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Constructors"

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="row">The table row containing the entity</param>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The constructor
        ''' </summary>
        ''' <param name="model">A model, which is default table container</param>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)

            ' Binds to the IfcPolyLoop table under the IFC4 module; the name must match the
            ' model's table.
            Dim table As Table = model.Tables("IfcPolyLoop")
            SetTable(table, False)
        End Sub

#End Region

        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Attribute getters and setters --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Attributes"

        ''' <summary>
        '''A list of points or vertices, described by IfcCartesianPoint entities.
        ''' </summary>
        Public Property Polygon() As List(Of IfcCartesianPoint)
            Get
                 ' A new list is built on every read; changes to it are not written back unless
                 ' the list is assigned through the setter.
                 Dim result As New List(Of IfcCartesianPoint)()
                 Dim rows As List(Of Row) = Me.GetReferencedRowList("Polygon")
                 Dim wrapper As Ifc4Base

                 ' A missing or empty reference list yields an empty list, never Nothing.
                 If rows IsNot Nothing AndAlso rows.Count > 0 Then
                     For Each rowItem As Row In rows
                         wrapper = Factory.GetWrapper(rowItem)
                         ' Rows that are not IfcCartesianPoint are skipped without error, so the
                         ' count can be lower than the stored list. For example, 5 rows with 2 of
                         ' another type give 3 vertices, and the loop sequence then closes over
                         ' different points.
                         If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCartesianPoint Then
                             result.Add(DirectCast(wrapper, IfcCartesianPoint))
                         End If
                     Next
                 End If

                 Return result
            End Get
            Set
                ' Vertex order follows value and is kept as given. value and every item must be
                ' non-Nothing, because each Row is read unchecked.
                Dim rows As New List(Of Row)()
                For Each item As IfcCartesianPoint In value
                    rows.Add(item.Row)
                Next
                Me.SetReferencedRowList("Polygon", rows)
            End Set
        End Property

#End Region
    End Class
End Namespace
