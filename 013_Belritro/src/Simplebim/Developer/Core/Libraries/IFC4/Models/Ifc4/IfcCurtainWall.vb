Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurtainWall.
''' <remarks>          
''' The IfcCurtainWall is a general facade system including all different technologies, like these based on window systems, casting or welding. It is a curtain wall system which is highly variable in the technical appearance, the type of connection between wall and storey, and the constructed enclosing.<br> 
''' <table border="1"> 
'''  <tr> 
'''    <th>Attributes</th> 
'''    <th>Datatype</th> 
'''     <th>Definition</th> 
'''  </tr> 
'''  <tr> 
'''     <td>PredefinedType (optional)</td> 
'''     <td><a href="lexical/IfcCurtainWallTypeEnum.htm">IfcCurtainWallTypeEnum</a></td> 
'''     <td>Enumeration defining the predefined types of a curtain wall. This includes: <ul> 
''' <li>USERDEFINED: user defined curtain wall</li> 
''' <li>NOTDEFINED: type of the curtain wall is unknown or not pre-defined in the enumeration list</li> 
''' </ul></td> 
'''  </tr> 
''' </table> 
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurtainWall
''' SUBTYPE OF (IfcBuildingElement);
'''  PredefinedType : OPTIONAL IfcCurtainWallTypeEnum;
''' END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public Class IfcCurtainWall
    Inherits IfcBuildingElement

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

        ' MyBase.New must come first, so the table is bound afterwards.
        MyBase.New(True)

        ' This key must match the model's table name.
        Dim tName As String = "IfcCurtainWall"
        ' Try to find the matching table.
        Me.SetTable(model.Tables(tName), False)

    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: Enumeration defining the predefined types of a curtain wall. This includes: <ul>
    ''' <li>USERDEFINED: user defined curtain wall</li>
    ''' <li>NOTDEFINED: type of the curtain wall is unknown or not pre-defined in the enumeration list</li>
    ''' </ul>
    ''' </summary
    Public Property PredefinedType As String
        Get
            ' The enumeration is held as a String, so values are compared and assigned by their
            ' literal names, such as "NOTDEFINED".
            Return MyBase.GetStringValue("PredefinedType")
        End Get
        Set(ByVal value As String)
            ' This class makes no check against the enumeration's names. Whatever string is given
            ' goes to the column setter.
            MyBase.SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property


#End Region

End Class

End Namespace
