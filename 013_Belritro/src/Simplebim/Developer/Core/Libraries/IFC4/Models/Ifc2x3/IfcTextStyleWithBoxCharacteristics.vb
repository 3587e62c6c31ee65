Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTextStyleWithBoxCharacteristics
    ''' </summary>
    Public Class IfcTextStyleWithBoxCharacteristics
        Inherits Ifc2x3Base

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for a standalone object 
        ''' not bound to a Model.
        ''' </summary>
        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' This class exposes no attributes of its own. The object only binds to its table,
            ' chosen by the ObjectType value, after the implicit parameterless Ifc2x3Base
            ' constructor has run.
            Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(CInt(ObjectType.IfcTextStyleWithBoxCharacteristics))
            Me.SetTable(table, False)
        End Sub


    End Class


End Namespace
