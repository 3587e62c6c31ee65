' Wraps one row of the model's IfcDimensionCurve table. It declares no properties of its own, so
' its data is reached through the members inherited from IfcAnnotationCurveOccurrence.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDimensionCurve
        Inherits IfcAnnotationCurveOccurrence
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' The flag overload skips any Row-based setup in the base, and the table is bound just
            ' below.
            MyBase.New(True)
            Dim NewTable As Table = model.Tables("IfcDimensionCurve")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"
#End Region

    End Class
End Namespace
