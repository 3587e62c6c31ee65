Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPreDefinedTerminatorSymbol is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcpredefinedterminatorsymbol ifcpredefinedsymbol Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcPreDefinedTerminatorSymbol"/>
Public Class IfcPreDefinedTerminatorSymbol
    Inherits IfcPreDefinedSymbol

    ''' <summary>
    ''' Wraps a row that already exists in the model.
    ''' </summary>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Uses the True overload so that no base constructor receives a row. SetTable then binds the
    ''' IfcPreDefinedTerminatorSymbol table, which the model must contain.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True) ' just set table and RowID - properties will be set for newly created instance
        Dim IfcPreDefinedTerminatorSymbol_tbl As Table = model.Tables(OMFR_IfcPreDefinedTerminatorSymbol)
        SetTable(IfcPreDefinedTerminatorSymbol_tbl, False)
    End Sub

End Class
End Namespace
