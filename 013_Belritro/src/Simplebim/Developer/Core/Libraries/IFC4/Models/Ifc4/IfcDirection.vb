Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' A representation item that defines the direction in 2 or 3 dimensions.
    '''heading: IfcDirection
    '''definition: The normalized ratios or components of a vector in direction cosines related to the defining coordinate
    ''' axes. If there are three components they are related to the coordinate axes as ratio of x, ratio of y, and ratio
    ''' of z. If there are only two components they are ratio of x and ratio of y.
    ''' NOTE More formally, the ratios are direction cosines. The ratios are not required to form a normal (unit) vector;
    ''' but the definition only makes sense if the vector defined is not a zero vector. Projections should be normalized
    ''' before calculations are performed by the receiving application.
    ''' 
    ''' <h1>Formal Propositions:</h1>
    ''' <table><tr><th>Name</th><th>Description</th></tr>
    ''' <tr><td>Dimension</td><td></td></tr>
    ''' <tr><td>ValidVector</td><td></td></tr>
    ''' </table>
    ''' </summary>
    Public Class IfcDirection
        Inherits IfcGeometricRepresentationItem
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            ' Wraps a row that already exists. The row's table is not checked here.
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Binds this object to the IfcDirection table rather than to the table of
            ' IfcGeometricRepresentationItem.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDirection)
            MyBase.SetTable(t, False)
        End Sub

        '''<summary>
        ''' SET [2:3] OF IfcRatioMeasure: Normalised ratios of the vector. 
        ''' The direction ratios are related to conventional right-handed coordinate axes (x,
        ''' y, z) as follows:
        ''' · ratio of x (DirectionRatios[1]) = cos(a) where a is the angle between the vector
        ''' and the positive x-axis;
        ''' · ratio of y (DirectionRatios[2]) = cos(b) where b is the angle between the vector
        ''' and the positive y-axis;
        ''' · ratio of z (DirectionRatios[3]) = cos(c) where c is the angle between the vector
        ''' and the positive z-axis.
        '''</summary>
        Public Property DirectionRatios As List(Of Double)
            Get
                ' The ratios need not be normalized, so normalize them before use. For example,
                ' (3, 4) has length 5 and normalizes to (0.6, 0.8), while (0, 0) gives no
                ' direction at all.
                Return MyBase.GetDoubleValueList(IFC4.Ifc4PropertiesEnum.IfcDirection_DirectionRatios)
            End Get
            Set(value As List(Of Double))
                ' The list is stored in order x, y, then z. IFC expects two or three values, and
                ' this setter does not check the count.
                MyBase.SetDoubleValueList(IFC4.Ifc4PropertiesEnum.IfcDirection_DirectionRatios, value)

            End Set
        End Property

    End Class
End Namespace
