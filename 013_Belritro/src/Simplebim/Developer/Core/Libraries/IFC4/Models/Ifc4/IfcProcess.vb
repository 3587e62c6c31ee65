' Abstract base for process wrappers, adding Identification and LongDescription strings to the
' object properties. Its two protected constructors forward to IfcObject, either with a row or
' with the Boolean flag.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcProcess
        Inherits IfcObject

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            ' Unlike the other Boolean constructors shown, this one passes the flag on to the
            ' IfcObject constructor instead of calling the parameterless one.
            MyBase.New(dummy)
        End Sub

        Public Property Identification As String
            Get
                Return Me.GetStringValue(NameOf(Identification))
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged(NameOf(Identification), value)
            End Set
        End Property

        Public Property LongDescription As String
            Get
                Return Me.GetStringValue(NameOf(LongDescription))
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged(NameOf(LongDescription), value)
            End Set
        End Property

    End Class

End Namespace
