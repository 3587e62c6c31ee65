' Wraps a procedure row, adding a PredefinedType string to the process properties. Identification
' and LongDescription come from the base class.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcProcedure
        Inherits IfcProcess

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)

            ' The Boolean base constructor skips table setup, so this constructor binds the
            ' IfcProcedure table itself.
            MyBase.New(True)

            Dim oTable As Table = model.Tables.Item(NameOf(IfcProcedure))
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
