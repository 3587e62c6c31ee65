' Abstract wrapper base for presentation styles, adding a Name string that is read and written
' under the key "Name".
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcPresentationStyle
        Inherits Ifc4Base

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Used by subclass model constructors, which bind their own table afterwards; the flag is
        ''' ignored.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New()
        End Sub

        Public Property Name As String
            Get
                Return Me.GetStringValue(NameOf(Name))
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged(NameOf(Name), value)
            End Set
        End Property

    End Class

End Namespace
