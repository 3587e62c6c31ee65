' Wraps a monetary unit row that holds a single currency string column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcMonetaryUnit : Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' No MyBase call appears, so Visual Basic inserts a call to Ifc2x3Base's parameterless
            ' constructor before the table lookup. This matches what the other model constructors
            ' do explicitly.
            Dim table = model.Tables(ProtectedStrings.Get(948892))
            SetTable(table, False)
        End Sub

        Public Property Currency As String
            Get
                Return GetStringValue(ProtectedStrings.Get(948940))
            End Get
            Set(value As String)
                SetStringValueIfChanged(ProtectedStrings.Get(948940), value)
            End Set
        End Property
    End Class
End Namespace
