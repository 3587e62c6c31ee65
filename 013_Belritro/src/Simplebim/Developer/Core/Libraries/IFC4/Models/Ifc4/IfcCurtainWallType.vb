Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurtainWallType.
''' <remarks>          
''' The IfcCurtainWallType defines a standard form, from which curtain walls can be reproduced. Typical curtain wall types are rectangular, but many shapes and sizes are available and can be produced from a good curtain wall system.
''' The IfcCurtainWallType is defined in a generic way. It does not only contain the visible components of the curtain wall, but also all components that participate in the description of the curtain wall system. This definition enables the tracking of changes of the design of a curtain wall.
''' Usually the definition of custom parameters are defined in form of inhouse standards. These standards should be set into assigned class of the IfcCurtainWallType.
''' In a typical case a curtain wall type will be derived from a company centric specification of a family of walls. Larger offices may use an office standard or corporate standard for the same purpose. Use a library reference to the appropriate standard in this case rather than assigning properties locally to each type. This enables the instances of IfcCurtainWall to be checked compliance against the relevant standard.<br> 
''' <table border="1"> 
'''  <tr> 
'''    <th>Attributes</th> 
'''    <th>Datatype</th> 
'''     <th>Definition</th> 
'''  </tr> 
'''  <tr> 
'''     <td>PredefinedType</td> 
'''     <td><a href="lexical/IfcCurtainWallTypeEnum.htm">IfcCurtainWallTypeEnum</a></td> 
'''     <td>Identifies the predefined types of a curtain wall type from which the type required may be set.</td> 
'''  </tr> 
''' </table> 
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurtainWallType
''' SUBTYPE OF (IfcBuildingElementType);
'''  PredefinedType : IfcCurtainWallTypeEnum;
''' WHERE
'''  WR01 : (PredefinedType &lt;&gt; IfcCurtainWallTypeEnum.USERDEFINED) OR ((PredefinedType = IfcCurtainWallTypeEnum.USERDEFINED) AND EXISTS (SELF\IfcObject.ObjectType));
'''END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public Class IfcCurtainWallType
    Inherits IfcBuildingElementType

#Region "Constructors"


    ''' <summary>
    ''' Use this constructor to wrap an existing Ifc4 object.
    ''' </summary>
    Public Sub New(ByVal row As Row)

        ' Wraps an existing row. No table lookup by name happens on this path.
        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Use this constructor to create a new empty Ifc4.
    ''' </summary>
    ''' <param name="model">The model to create the wrapped Ifc4 Object in.</param>
    Public Sub New(ByVal model As Model)

        ' MyBase.New must come first, so the table is bound after the empty base exists.
        MyBase.New(True)

        ' This key must match the model's table name.
        Dim tName As String = "IfcCurtainWallType"
        ' Try to find the matching table.
        Me.SetTable(model.Tables(tName), False)

    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: Identifies the predefined types of a curtain wall type from which the type required may be set.
    ''' </summary
    Public Property PredefinedType As String
        Get
            ' Held as a String, so values are compared by literal name, such as "USERDEFINED".
            Return MyBase.GetStringValue("PredefinedType")
        End Get
        Set(ByVal value As String)
            ' Nothing in this class ties the value to the enumeration. When "USERDEFINED" is set,
            ' the type's where rule also expects ObjectType to exist, and this setter does not
            ' check that.
            MyBase.SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property


#End Region

End Class

End Namespace
