' Abstract base that gives presentation styles a Name string held in the row. It has a
' row-wrapping constructor and an empty flag constructor for subclasses that bind their own table.
Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcPresentationStyle is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcpresentationstyle ifcworkingmodel Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcPresentationStyle"/>
Public MustInherit Class IfcPresentationStyle
    Inherits Ifc2x3Base

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Visual Basic implicitly runs the parameterless Ifc2x3Base constructor here, and the flag
    ''' value is ignored.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)

    End Sub
    Public Property Name As String
        Get
            Return GetStringValue(OMFR_IfcPresentationStyle_Name)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcPresentationStyle_Name, v)
        End Set
    End Property

End Class
End Namespace
