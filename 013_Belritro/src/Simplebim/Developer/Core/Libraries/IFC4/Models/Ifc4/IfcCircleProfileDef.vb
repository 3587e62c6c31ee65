Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' The protected dummy constructor lets IfcCircleHollowProfileDef bind its own table instead of
''' this one.
''' </summary>
Public Class IfcCircleProfileDef
 Inherits IfcParameterizedProfileDef

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   ''' <summary>
    ''' Constructor for initialization purposes with specified table. Attention: do not use to add relationship to the database.
    ''' </summary>
   Protected Sub New(ByVal dummy As Boolean)
      ' This leaves the table unbound; callers must call SetTable afterwards.
      MyBase.New(dummy) 
   End Sub

    '' <summary>
    '' Creates a new IfcCircleProfileDef entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcCircleProfileDef entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(478756))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcCircleProfileDef attribute "Radius".
    '' </summary>
    Public Property Radius() As Double?
        Get 
            ' IfcCircleHollowProfileDef inherits this Radius, so both profile kinds read the same
            ' column key.
            Return GetMeasureValue(GetString(92340))
        End Get
        Set
            SetMeasureValueIfChanged(GetString(92340), value)
         End Set
    End Property

End Class

End Namespace
