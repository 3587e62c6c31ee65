Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPreDefinedSymbol is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcpredefinedsymbol ifcpredefineditem Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcPreDefinedSymbol"/>
Public MustInherit Class IfcPreDefinedSymbol
    Inherits IfcPreDefinedItem

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The flag is forwarded to IfcPreDefinedItem, which ignores it. The concrete symbol class must
    ''' call SetTable.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

End Class
End Namespace
