' Wraps a data-cube row as a furniture type and adds one text attribute. All other behaviour,
' including the rowless start used by the model constructor, comes from IfcFurnishingElementType.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcFurnitureType
    Inherits IfcFurnishingElementType

    Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Sub New(model as Model)
        MyBase.New(True)
        Dim o As Table = model.Tables("")
        SetTable(o, False)
    End Sub


    ''' <summary>
    ''' The getter and setter both use the column key "AssemblyPlace", so renaming one key without
    ''' the other would split reads from writes.
    ''' </summary>
    Public Property AssemblyPlace As String
        Get
            Return GetStringValue("AssemblyPlace")
        End Get
        Set(value As String)
            SetStringValueIfChanged("AssemblyPlace",value)
        End Set
    End Property
End Class

End Namespace
