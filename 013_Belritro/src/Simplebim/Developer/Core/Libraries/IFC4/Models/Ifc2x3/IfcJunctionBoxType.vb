' Wraps an IfcJunctionBoxType row, exposing its PredefinedType column as a string and creating new
' instances against the model's table of that name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcJunctionBoxType
    Inherits IfcFlowFittingType
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables("IfcJunctionBoxType")
        Me.SetTable(table, False)
    End Sub
     Public Property PredefinedType As String
        Get
            ' Read and written as raw text; no allowed set of values is checked here.
            Return MyBase.GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            MyBase.SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property
End Class
End Namespace
