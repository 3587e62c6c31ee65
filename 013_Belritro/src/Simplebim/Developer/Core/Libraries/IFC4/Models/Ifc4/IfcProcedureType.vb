' Wraps a procedure type row with a PredefinedType string that is stored under the key
' "PredefinedType".
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcProcedureType
        Inherits IfcTypeProcess

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New(True)

            Dim oTable As Table = model.Tables.Item(NameOf(IfcProcedureType))
            Me.SetTable(oTable, False)

        End Sub

        Public Property PredefinedType As String
            Get
                Return Me.GetStringValue(NameOf(PredefinedType))
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged(NameOf(PredefinedType), value)
            End Set
        End Property

    End Class

End Namespace
