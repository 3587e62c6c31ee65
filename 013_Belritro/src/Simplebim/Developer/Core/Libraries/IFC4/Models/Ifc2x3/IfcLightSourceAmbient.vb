Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A light source is a directive to emit electromagnetic radiation from particular point in 3D space. Several subtypes exist, which provide more detailed information on the type of light source (ambient, point, spot).
    ''' </summary>
    Public Class IfcLightSourceAmbient
        Inherits IfcLightSource

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Runs the base flag constructor first, then binds to the ambient table. Name, colour and
        ''' intensities all come from IfcLightSource.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(HyperLink.LightSourceAmbientTable)
            SetTable(table, False)
        End Sub

    End Class

End Namespace
