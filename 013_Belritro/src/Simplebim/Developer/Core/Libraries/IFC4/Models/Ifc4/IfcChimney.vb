Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcChimney
 Inherits IfcBuildingElement

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcChimney entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcChimney entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' The new row goes into the chimney occurrence table, which is apart from the
        ' IfcChimneyType table.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(487996))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcChimney attribute "PredefinedType".
    '' </summary>
    Public Property PredefinedType() As String
        Get 
            Return GetStringValue(GetString(72668))
        End Get
        Set
            ' Any string is written as given; this wrapper does not check it against the allowed
            ' predefined types.
            SetStringValueIfChanged(GetString(72668), value)
         End Set
    End Property

End Class

End Namespace
