' Wraps a switching device row. The Model constructor builds an instance without a row and binds
' it to this class's table, and PredefinedType maps to a single string column.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcSwitchingDevice
        Inherits IfcFlowController

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' The table is fetched by key from model.Tables, so the Model passed in must contain a
            ' table under that key.
            Dim TheTable = model.Tables("_495824")
            SetTable(TheTable, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue("_86948")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("_86948", value)
            End Set
        End Property


    End Class

End Namespace
