' Abstract layer between IfcObjectDefinition and the concrete object wrappers that adds the
' ObjectType string attribute. Both constructors forward unchanged to the base.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public MustInherit Class IfcObject : Inherits IfcObjectDefinition

    Protected Sub New(row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Used by subclasses that create a new instance and then bind it to their own table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub

    Public Property ObjectType As String
      Get
        Return GetStringValue(60754)
      End Get
      Set
        SetStringValueIfChanged(60754, Value)
      End Set
    End Property

  End Class

End Namespace
