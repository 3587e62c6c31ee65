' Wraps an IfcRightCircularCone row with no extra properties; all data access is inherited from
' IfcCsgPrimitive3D.
Imports Belritro.Simplebim.Developer.Core.DataCube.TypeEx
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel



Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcRightCircularCone
        Inherits IfcCsgPrimitive3D


#Region "Constructors"


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' Takes the row-less base path through MyBase.New(True), then binds to the model's
        ''' IfcRightCircularCone table.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Symbol2x3.IfcRightCircularCone)
            SetTable(table, False)
        End Sub

#End Region


    End Class

End Namespace
