' Abstract base that gives every predefined item a Name string stored in the row. Its two
' constructors let subclasses either wrap an existing row or start without a row and bind their
' own table later.
Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPreDefinedItem is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcpredefineditem ifcworkingmodel Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcPreDefinedItem"/>
Public MustInherit Class IfcPreDefinedItem
    Inherits Ifc2x3Base

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' There is no MyBase call here, so Visual Basic runs the parameterless Ifc2x3Base constructor
    ''' and never reads the flag value.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
    End Sub

    Public Property Name As String
        Get
            Return GetStringValue(OMFR_IfcPreDefinedItem_Name)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPreDefinedItem_Name, v)
        End Set
    End Property


End Class
End Namespace
