' Abstract wrapper that pairs a profile name string with a reference to an IfcProfileDef. The
' getter resolves the stored row through Factory and returns Nothing unless the row wraps as a
' profile definition. Subclasses bind their table through the flag constructor.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    Public MustInherit Class IfcProfileProperties : Inherits Ifc2x3Base


        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub


        Protected Sub New(dummy As Boolean)
            MyBase.New()
        End Sub


        'Attributes:
        '---------------------
        Public Property ProfileName As String
            Get
                Return GetStringValue("ProfileName")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ProfileName", value)
            End Set
        End Property


        Public Property ProfileDefinition As IfcProfileDef
            Get
                Dim wr As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("ProfileDefinition"))
                If wr IsNot Nothing AndAlso TypeOf wr Is IfcProfileDef Then
                    Return wr
                End If
                Return Nothing
            End Get
            Set(value As IfcProfileDef)
                ' value must not be Nothing here, since its Row is read without a check.
                SetReferencedRow("ProfileDefinition", value.Row)
            End Set
        End Property

    End Class


End Namespace
