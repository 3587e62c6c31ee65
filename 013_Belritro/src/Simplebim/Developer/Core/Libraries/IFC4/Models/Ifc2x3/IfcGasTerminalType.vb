' Wraps a data-cube row as a gas terminal type and exposes one text attribute, PredefinedType.
' Rows and tables are bound as in the sibling wrappers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcGasTerminalType
    Inherits IfcFlowTerminalType

    Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Sub New(model as Model)
        MyBase.New(True)
        Dim o As Table = model.Tables("")
        SetTable(o, False)
    End Sub


    ''' <summary>
    ''' The value is kept as a plain string under the key "PredefinedType". Nothing here checks it
    ''' against a fixed list of allowed values.
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            SetStringValueIfChanged("PredefinedType",value)
        End Set
    End Property
End Class

End Namespace
