' Wraps an IfcRoof row and adds one string attribute, ShapeType, to what IfcBuildingElement
' provides. An instance comes either from an existing row or from a model, which binds it to the
' IfcRoof table.
Imports Belritro.Simplebim.Developer.Core.DataCube.TypeEx
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcRoof
        Inherits IfcBuildingElement


#Region "Constructors"


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub


        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Symbol2x3.IfcRoof)
            SetTable(table, False)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Reads and writes the netIfcRoof_ShapeType column as plain text through the base string
        ''' accessors.
        ''' </summary>
        Public Property ShapeType As String
            Get
                Return GetStringValue(Symbol2x3.netIfcRoof_ShapeType)
            End Get

            Set(value As String)
                SetStringValueIfChanged(Symbol2x3.netIfcRoof_ShapeType, value)
            End Set
        End Property

#End Region


    End Class


End Namespace
