Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A light source is a directive to emit electromagnetic radiation from particular point in 3D space. Several subtypes exist, which provide more detailed information on the type of light source (ambient, point, spot).
    ''' </summary>
    Public Class IfcLightSourceDirectional
        Inherits IfcLightSource

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Runs the base flag constructor first, then binds to the directional table.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(HyperLink.LightSourceDirectionalTable)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Characterizes direction of light.
        ''' </summary>
        Public Property Orientation() As IfcDirection
            Get
                ' Returns Nothing when the wrapper is not an IfcDirection. This column is separate
                ' from IfcLightSourceSpot.Orientation.
                Return TryCast(GetWrapper(Me.GetReferencedRow(HyperLink.LightSourceDirectional_Orientation)), IfcDirection)
            End Get
            Set(ByVal Value As IfcDirection)
                ' Passing Nothing throws at Value.Row, so the orientation cannot be cleared here.
                SetReferencedRow(HyperLink.LightSourceDirectional_Orientation, Value.Row)
            End Set
        End Property

    End Class

End Namespace
