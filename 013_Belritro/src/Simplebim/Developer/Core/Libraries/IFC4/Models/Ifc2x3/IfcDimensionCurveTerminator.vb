' Wraps one row of the model's IfcDimensionCurveTerminator table and adds a Role string column to
' what IfcTerminatorSymbol provides. Role is read through GetStringValue and written through
' SetStringValueIfChanged on the same column name.
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcDimensionCurveTerminator
        Inherits IfcTerminatorSymbol
#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' The flag constructor defers table binding to the SetTable call that follows.
            MyBase.New(True)
            Dim NewTable As Table = model.Tables("IfcDimensionCurveTerminator")
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#Region "Role"

        Public Property Role As String
            Get
                Return MyBase.GetStringValue("Role")
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("Role", value)
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
