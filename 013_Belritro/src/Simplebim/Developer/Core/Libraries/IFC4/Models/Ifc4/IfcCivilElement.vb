Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcCivilElement
 Inherits IfcElement

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcCivilElement entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcCivilElement entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' The new row goes into the civil element table. This class adds no attributes; all of
        ' them come from IfcElement.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(485482))
        SetTable(table, False)
    End Sub

End Class

End Namespace
