Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcCircleHollowProfileDef
 Inherits IfcCircleProfileDef

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcCircleHollowProfileDef entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcCircleHollowProfileDef entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' The inherited Radius is available, but only this class's table is set, because the
        ' parent's model constructor is bypassed.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(478692))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcCircleHollowProfileDef attribute "WallThickness".
    '' </summary>
    Public Property WallThickness() As Double?
        Get 
            Return GetMeasureValue(GetString(129656))
        End Get
        Set
            ' WallThickness is not checked against Radius here, so a wall thicker than the radius
            ' is stored as given.
            SetMeasureValueIfChanged(GetString(129656), value)
         End Set
    End Property

End Class

End Namespace
