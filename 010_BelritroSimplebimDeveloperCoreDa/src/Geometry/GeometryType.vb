Namespace Geometry

''' <summary>
''' Provides a list of supported geometry types.
''' </summary>
Public Enum GeometryType As Byte

    ''' <summary>
    ''' Geometry type is unknown
    ''' </summary>
    Unknown

    ''' <summary>
    ''' Geometry type represents 3 dimensional point
    ''' </summary>
    Point3D

    ''' <summary>
    ''' Geometry type represents 3 dimensional direction
    ''' </summary>
    Direction3D

    ''' <summary>
    ''' Geometry type represents 3 dimensional polyline.
    ''' </summary>
    Polyline3D

    ''' <summary>
    ''' Geometry type represents 3 dimensional face by identifying face border.
    ''' </summary>
    Face3D

    ''' <summary>
    ''' Geometry type represents 3 dimensional feature defined as set of faces.
    ''' </summary>
    ''' <remarks>Feature is geometric representation of one real or abstract object.</remarks>
    Feature3D

    ''' <summary>
    ''' Geometry type represents faced boundary representation as representation of solid object.
    ''' </summary>
    FacetedBrep

    ''' <summary>
    ''' Geometry type represents faced boundary representation with voids as representation of solid object.
    ''' </summary>
    FacetedBrepWithVoids

    ''' <summary>
    ''' Geometry type represents face based surface model as representation of non-solid object.
    ''' </summary>
    FaceBasedSurfaceModel

    ''' <summary>
    ''' Geometry type represents shell based surface model as representation of non-solid object.
    ''' </summary>
    ShellBasedSurfaceModel

    ''' <summary>
    ''' Geometry type represents connected face set as collection of faces.
    ''' </summary>
    ConnectedFaceSet

    ''' <summary>
    ''' Geometry type represents closed shell as representation of solid object.
    ''' </summary>
    ClosedShell

    ''' <summary>
    ''' Geometry type represents open shell as representation of non-solid object.
    ''' </summary>
    OpenShell

    ''' <summary>
    ''' Geometry type represents face bounds defined by list of polyloops.
    ''' </summary>
    FaceBound

    ''' <summary>
    ''' Geometry type represents face outer bounds defined by polyloop.
    ''' </summary>
    FaceOuterBound

    ''' <summary>
    ''' Geometry type represents polyline.
    ''' </summary>
    Polyline

    ''' <summary>
    ''' Geometry type represents polyloop.
    ''' </summary>
    Polyloop

    ''' <summary>
    ''' Geometry type represents list of 3d points.
    ''' </summary>
    CartesianPointList

End Enum

End Namespace
