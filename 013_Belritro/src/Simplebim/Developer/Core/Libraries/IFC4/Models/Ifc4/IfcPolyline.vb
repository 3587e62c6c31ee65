Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    '''The IfcPolyline represents a bounded curve made up from line segments. It shall have a minimum of two points.
    ''' </summary>
    Public Class IfcPolyline
        Inherits IfcBoundedCurve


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

            ' Binds to the IfcPolyline table under the IFC4 module; the name must match the
            ' model's table.
            Dim table As Table = model.Tables("IfcPolyline")
            SetTable(table, False)
        End Sub

#End Region

        ' --------------------------------------------------------------------------------------------------------------------------------
        ' -- Attribute getters and setters --
        ' --------------------------------------------------------------------------------------------------------------------------------

#Region "Attributes"

        ''' <summary>
        '''An ordered list of points or vertices.
        ''' </summary>
        Public Property Points() As List(Of IfcCartesianPoint)
            Get
                 ' A new list is built on every read, so editing it does not change the model;
                 ' assign the whole list back through the setter.
                 Dim result As New List(Of IfcCartesianPoint)()
                 Dim rows As List(Of Row) = Me.GetReferencedRowList("Points")
                 Dim wrapper As Ifc4Base

                 ' A missing or empty reference list gives an empty list, never Nothing.
                 If rows IsNot Nothing AndAlso rows.Count > 0 Then
                     For Each rowItem As Row In rows
                         wrapper = Factory.GetWrapper(rowItem)
                         ' Rows that do not wrap as IfcCartesianPoint are dropped silently. With 4
                         ' referenced rows of which 1 is another type, 3 points come back and the
                         ' positions after it shift by one.
                         If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCartesianPoint Then
                             result.Add(DirectCast(wrapper, IfcCartesianPoint))
                         End If
                     Next
                 End If

                 Return result
            End Get
            Set
                ' The order of value is kept. value and each item must be non-Nothing, since each
                ' Row is read unchecked. The two-point minimum from the summary is not enforced.
                Dim rows As New List(Of Row)()
                For Each item As IfcCartesianPoint In value
                    rows.Add(item.Row)
                Next
                Me.SetReferencedRowList("Points", rows)
            End Set
        End Property

#End Region
    End Class
End Namespace
