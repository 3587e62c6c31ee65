' Wraps one row of the model's IfcDirection table. Its only own column, DirectionRatios, holds a
' list of Double values that is read and written as a whole.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDirection
        Inherits IfcGeometricRepresentationItem
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim NewTable As Table = model.Tables("IfcDirection")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#Region "DirectionRatios"
        Public Property DirectionRatios() As List(Of Double)
            Get
                Return MyBase.GetDoubleValueList("DirectionRatios")
            End Get
            Set(value As List(Of Double))
                ' The entire list is handed to SetDoubleValueList. To change one ratio, read the
                ' list, edit it and assign it back.
                MyBase.SetDoubleValueList("DirectionRatios", value)
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
