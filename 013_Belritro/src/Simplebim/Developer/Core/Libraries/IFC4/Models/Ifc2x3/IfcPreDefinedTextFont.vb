Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPreDefinedTextFont is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcpredefinedtextfont ifcpredefineditem Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcPreDefinedTextFont"/>
Public MustInherit Class IfcPreDefinedTextFont
    Inherits IfcPreDefinedItem

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The flag is forwarded to IfcPreDefinedItem, which ignores it. The concrete font class must
    ''' call SetTable.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

End Class
End Namespace
