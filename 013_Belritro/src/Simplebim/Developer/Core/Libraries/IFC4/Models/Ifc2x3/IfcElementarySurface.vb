' Abstract surface wrapper whose Position attribute turns the referenced "Position" row into an
' IfcAxis2Placement3D wrapper through Factory.GetWrapper, and when set stores the given wrapper's
' row as that reference.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public MustInherit Class IfcElementarySurface
    Inherits IfcSurface

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' L0
    ''' Name of AttributeDeclaration: Position
    ''' Datatype: IfcAxis2Placement3D; 
    ''' </summary>
    Public Property Position As IfcAxis2Placement3D
        Get
            ' TryCast yields Nothing when the referenced row has no wrapper or wraps some other
            ' type.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("Position")), IfcAxis2Placement3D)
        End Get
        Set(value As IfcAxis2Placement3D)
            ' Assigning Nothing throws on value.Row before the reference is touched.
            SetReferencedRow("Position", value.Row)
        End Set
    End Property

End Class
End Namespace
