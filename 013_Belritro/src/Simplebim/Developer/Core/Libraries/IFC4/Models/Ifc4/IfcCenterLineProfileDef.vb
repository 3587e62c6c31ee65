Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' The model constructor sets only this class's table, not the table of the
''' IfcArbitraryOpenProfileDef parent.
''' </summary>
Public Class IfcCenterLineProfileDef
 Inherits IfcArbitraryOpenProfileDef

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcCenterLineProfileDef entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcCenterLineProfileDef entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(478632))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcCenterLineProfileDef attribute "Thickness".
    '' </summary>
    Public Property Thickness() As Double?
        Get 
            ' This is read as a measure value, not a plain double like the transformation operator
            ' scales.
            Return GetMeasureValue(GetString(119302))
        End Get
        Set
            ' The value is passed through unchecked, and Nothing is accepted as the nullable type
            ' allows.
            SetMeasureValueIfChanged(GetString(119302), value)
         End Set
    End Property

End Class

End Namespace
