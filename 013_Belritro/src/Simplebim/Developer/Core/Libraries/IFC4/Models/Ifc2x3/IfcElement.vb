' Abstract wrapper over a data-model row that adds a string Tag attribute, read and written under
' the column name "Tag", and passes both of its constructors straight to IfcProduct.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' L2
''' </summary>
Public MustInherit Class IfcElement
    Inherits IfcProduct

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Concrete subclasses call this with True and then attach their own model table through
    ''' SetTable.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' L0
    ''' Name of AttributeDeclaration: Tag
    ''' Datatype: String
    ''' </summary>
    Public Property Tag As String
        Get
            Return GetStringValue("Tag")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Tag", value)
        End Set
    End Property

End Class
End Namespace
