Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcCircle
 Inherits IfcConic

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcCircle entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcCircle entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' The new row goes into the curve table for circles, not the circle profile table.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(472520))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcCircle attribute "Radius".
    '' </summary>
    Public Property Radius() As Double?
        Get 
            ' This Radius uses a different column key from IfcCircleProfileDef.Radius, so the
            ' curve and the profile do not share a value.
            Return GetMeasureValue(GetString(92294))
        End Get
        Set
            SetMeasureValueIfChanged(GetString(92294), value)
         End Set
    End Property

End Class

End Namespace
