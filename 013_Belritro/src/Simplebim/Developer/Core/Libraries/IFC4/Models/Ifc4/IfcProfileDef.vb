' Wraps a profile definition row with ProfileType and ProfileName strings. The class is not
' abstract, so it can be bound to its own table or, through the protected Boolean constructor,
' serve as a base.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcProfileDef
        Inherits Ifc4Base

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Leaves the table unset so that a subclass can bind its own.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New()
        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New()

            ' Binds the table named IfcProfileDef.
            Dim oTable As Table = model.Tables.Item(NameOf(IfcProfileDef))
            Me.SetTable(oTable, False)

        End Sub

        Public Property ProfileType As String
            Get
                Return Me.GetStringValue(NameOf(ProfileType))
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged(NameOf(ProfileType), value)
            End Set
        End Property

        Public Property ProfileName As String
            Get
                Return Me.GetStringValue(NameOf(ProfileName))
            End Get
            Set(ByVal value As String)
                Me.SetStringValueIfChanged(NameOf(ProfileName), value)
            End Set
        End Property

    End Class

End Namespace
