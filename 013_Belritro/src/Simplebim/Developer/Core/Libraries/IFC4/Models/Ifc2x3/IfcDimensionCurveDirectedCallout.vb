' Wraps one row of the model's IfcDimensionCurveDirectedCallout table and adds no properties to
' IfcDraughtingCallout. Besides the Row and Model constructors, it offers a protected pass-through
' constructor for subclasses.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDimensionCurveDirectedCallout
        Inherits IfcDraughtingCallout
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Subclasses such as IfcDiameterDimension call MyBase.New(True) to reach this overload,
        ''' which skips this class's own table lookup so they can bind their own table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim NewTable As Table = model.Tables("IfcDimensionCurveDirectedCallout")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#End Region

    End Class
End Namespace
