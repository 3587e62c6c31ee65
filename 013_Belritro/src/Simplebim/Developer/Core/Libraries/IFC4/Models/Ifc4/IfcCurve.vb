Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurve.
''' <remarks>          
''' The supertype IfcCurve stands for all geometric curves that are embedded either into the three-dimensional or into the two-dimensional cartesian space. Instances of this type shall not be instantiated directly. For enabling associativity of geometries within other immediate subtypes of IfcRepresentationItem only root entities are allowed to be referenced. Therefore, this class is of an abstract nature and subtypes shall be instantiated.<br> 
''' <img src="..\chunk\IfcCurve.png" style="max-width: 1000px; max-height: 1000px;" alt="IfcCurve"> 
''' <table border="1"> 
'''  <tr> 
'''    <th>Attributes</th> 
'''    <th>Datatype</th> 
'''     <th>Definition</th> 
'''  </tr> 
''' </table> 
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurve
''' ABSTRACT SUPERTYPE OF (ONEOF (IfcBoundaryCurve, IfcBoundedCurve, IfcConic, IfcLine, IfcOffsetCurve2D, IfcOffsetCurve3D, IfcPCurve))
''' SUBTYPE OF (IfcGeometricRepresentationItem);
''' END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public MustInherit Class IfcCurve
    Inherits IfcGeometricRepresentationItem

#Region "Constructors"

    ''' <summary>
    ''' Use this constructor to wrap an existing Ifc4 object.
    ''' </summary>
    Protected Sub New(ByVal row As Row)

        ' The constructor is Protected and the class is MustInherit, so only subclass constructors
        ' reach this.
        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Use this constructor to create a new empty Ifc4.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)

        ' The flag goes to the base unchanged. This class has no model constructor, so each
        ' concrete subclass binds its own table after calling MyBase.New(True).
        MyBase.New(dummy)

    End Sub

#End Region

End Class

End Namespace
