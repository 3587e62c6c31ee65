' Wraps a directional light source row whose one property, Orientation, is a reference to another
' row. On each read, Factory.GetWrapper turns that stored row back into a wrapper object.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.FactoryIfc4
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcLightSourceDirectional
        Inherits IfcLightSource

        Public Sub New(ByVal row As Row)

            MyBase.New(row)

        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New(True)
            Dim table As Table = model.Tables(IfcLightSourceDirectionalTable)
            SetTable(table, False)

        End Sub

        Public Property Orientation() As IfcDirection

            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcLightSourceDirectionalOrientationName))
                ' If the wrapper built for the referenced row is not an IfcDirection, the getter
                ' returns Nothing instead of failing on the cast.
                If (value IsNot Nothing) AndAlso TypeOf value Is IfcDirection Then Return DirectCast(value, IfcDirection) Else Return Nothing
            End Get
            Set(ByVal value As IfcDirection)

                SetReferencedRow(IfcLightSourceDirectionalOrientationName, value.Row)
            End Set
        End Property

    End Class

End Namespace
