' Wraps an outlet row under IfcFlowTerminal, binds new instances to model.Tables(496), and adds
' one string property.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.Application.Interfaces

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Partial Public Class IfcOutlet
        Inherits IfcFlowTerminal

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(496)
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' PredefinedType is kept as a plain string under 33, so any text is accepted; nothing here
        ''' checks it against a fixed set.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return MyBase.GetStringValue(33)
            End Get
            Set(value As String)
                MyBase.SetStringValueIfChanged(33, value)
            End Set
        End Property

    End Class
End Namespace
