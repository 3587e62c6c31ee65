' Wraps an outlet type row under IfcFlowTerminalType, binds new instances to model.Tables(497),
' and adds one string property.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.Application.Interfaces

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Partial Public Class IfcOutletType
        Inherits IfcFlowTerminalType

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(497)
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' PredefinedType is a plain string under 35, so any text is accepted; nothing here checks
        ''' it against a fixed set.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return MyBase.GetStringValue(35)
            End Get
            Set(value As String)
                MyBase.SetStringValueIfChanged(35, value)
            End Set
        End Property

    End Class
End Namespace
