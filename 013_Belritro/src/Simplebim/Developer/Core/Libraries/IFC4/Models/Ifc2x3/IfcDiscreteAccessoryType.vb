' Wraps one row of the model's IfcDiscreteAccessoryType table and adds no properties to
' IfcElementComponentType. It also offers a protected flag constructor for subclasses.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDiscreteAccessoryType
        Inherits IfcElementComponentType
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Passes the flag up the chain, so a subclass can skip this class's table lookup and bind
        ''' its own table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim NewTable As Table = model.Tables("IfcDiscreteAccessoryType")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#End Region

    End Class
End Namespace
