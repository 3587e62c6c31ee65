' Wraps one row of the model's IfcDiameterDimension table. The class adds no properties, so its
' data is reached through the members it inherits from IfcDimensionCurveDirectedCallout.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDiameterDimension
        Inherits IfcDimensionCurveDirectedCallout
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' Reaches the base class's protected flag constructor, which leaves table binding to
            ' the SetTable call below.
            MyBase.New(True)
            Dim NewTable As Table = model.Tables("IfcDiameterDimension")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#End Region

    End Class
End Namespace
