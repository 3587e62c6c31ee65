' Abstract base for profile definition wrappers that exposes the profile type and name as string
' columns. The protected flag constructor ignores its argument and calls the parameterless base
' constructor, so concrete subclasses bind their own table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    Public MustInherit Class IfcProfileDef : Inherits Ifc2x3Base


        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub


        Protected Sub New(dummy As Boolean)
            MyBase.New()
        End Sub


        'Attributes:
        '---------------------
        Public Property ProfileType As String
            Get
                Return GetStringValue("ProfileType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ProfileType", value)
            End Set
        End Property

        Public Property ProfileName As String
            Get
                Return GetStringValue("ProfileName")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ProfileName", value)
            End Set
        End Property


    End Class


End Namespace
