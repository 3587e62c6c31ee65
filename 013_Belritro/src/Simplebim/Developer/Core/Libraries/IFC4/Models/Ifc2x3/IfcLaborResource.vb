' Wraps an IfcLaborResource row, exposing its SkillSet column as a string and creating new
' instances against the model's "IfcLaborResource" table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcLaborResource
    Inherits IfcConstructionResource
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables("IfcLaborResource")
        Me.SetTable(table, False)
    End Sub
     Public Property SkillSet As String
        Get
            ' Passed through as raw text with no validation or trimming in this class.
            Return MyBase.GetStringValue("SkillSet")
        End Get
        Set(value As String)
            MyBase.SetStringValueIfChanged("SkillSet", value)
        End Set
    End Property
End Class
End Namespace
