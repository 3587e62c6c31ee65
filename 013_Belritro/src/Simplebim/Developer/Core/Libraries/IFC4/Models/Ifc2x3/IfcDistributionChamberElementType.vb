' Wraps one row of the model's IfcDistributionChamberElementType table. On top of
' IfcDistributionFlowElementType, it adds a PredefinedType string column, read through
' GetStringValue and written through SetStringValueIfChanged.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDistributionChamberElementType
        Inherits IfcDistributionFlowElementType
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim NewTable As Table = model.Tables("IfcDistributionChamberElementType")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#Region "PredefinedType"

        Public Property PredefinedType As String
            Get
                Return MyBase.GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                ' PredefinedType is kept as free text; nothing in this class checks it against a
                ' fixed set of values, so any string reaches the column.
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
