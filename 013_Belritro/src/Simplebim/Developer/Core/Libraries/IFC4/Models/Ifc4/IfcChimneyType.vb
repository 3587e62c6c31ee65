Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcChimneyType
 Inherits IfcBuildingElementType

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcChimneyType entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcChimneyType entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' The new row goes into the chimney type table; occurrences are created through
        ' IfcChimney.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(488030))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcChimneyType attribute "PredefinedType".
    '' </summary>
    Public Property PredefinedType() As String
        Get 
            Return GetStringValue(GetString(72732))
        End Get
        Set
            ' This column key differs from IfcChimney.PredefinedType, and the string is written
            ' without validation.
            SetStringValueIfChanged(GetString(72732), value)
         End Set
    End Property

End Class

End Namespace
