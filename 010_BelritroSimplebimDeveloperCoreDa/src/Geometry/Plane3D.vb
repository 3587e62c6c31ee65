Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace Geometry
''' <summary>
''' A class containing data of a plane in 3D.
''' </summary>
Public Class Plane3D

#Region "Properties"

    ''' <summary>
    ''' Normal vector of the plane.
    ''' </summary>
    ''' <remarks>
    ''' <para>Cross product between v1 and v2 vectors in a plane.</para>
    ''' </remarks>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Property PlaneVector As Vector3

    ''' <summary>
    ''' Point of the plane.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Property PlanePoint As Vector3

#End Region 'Properties

#Region "Constructor(s)"

    ''' <summary>
    ''' Initialize class.
    ''' </summary>
    ''' <param name="planeVector">Normal vector of the plane.</param>
    ''' <param name="planePoint">Point of the plane.</param>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Sub New(planeVector As Vector3, planePoint As Vector3)

        ' Both values are kept as given. The normal is neither normalized nor checked for zero
        ' length, and the point is held as a Vector3. Both properties stay settable after
        ' construction.
        Me.PlanePoint = planePoint
        Me.PlaneVector = planeVector

    End Sub

#End Region 'Constructor(s)

End Class
End Namespace
