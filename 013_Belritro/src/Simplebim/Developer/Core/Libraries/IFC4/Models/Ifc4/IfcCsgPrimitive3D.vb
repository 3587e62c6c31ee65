' Abstract base for solid primitives positioned by a 3D axis placement. The placement is stored as
' a referenced row and wrapped through the factory on each read.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public MustInherit Class IfcCsgPrimitive3D

        Inherits IfcGeometricRepresentationItem

#Region "constructors"

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Forwards the flag unchanged, so the base class decides how an unbound wrapper is set up.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

#End Region

#Region "properties"

        Public Property Position As IfcAxis2Placement3D
            Get
                Dim ret As IfcAxis2Placement3D
                Dim wrapper As Ifc4Base = Me.Factory.GetWrapper(GetReferencedRow("Position"))
                ' Returns Nothing when the factory yields no wrapper or one of another type. The
                ' setter dereferences Value.Row, so assigning Nothing throws.
                If (Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcAxis2Placement3D) Then
                    ret = wrapper
                Else
                    ret = Nothing
                End If

                Return ret
            End Get
            Set
                SetReferencedRow("Position", Value.Row)
            End Set
        End Property

#End Region

    End Class
End Namespace
