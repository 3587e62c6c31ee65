Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPreDefinedCurveFont is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcpredefinedcurvefont ifcpredefineditem Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcPreDefinedCurveFont"/>
Public MustInherit Class IfcPreDefinedCurveFont
    Inherits IfcPreDefinedItem

    ''' <summary>
    ''' This type is abstract and is built only by subclasses, either from an existing row or
    ''' through the flag overload.
    ''' </summary>
    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' IfcPreDefinedItem ignores the flag and passes no row. A concrete subclass must call SetTable
    ''' afterwards.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

End Class
End Namespace
