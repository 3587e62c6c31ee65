Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcChillerType
 Inherits IfcEnergyConversionDeviceType

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcChillerType entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcChillerType entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' The new row goes into the chiller type table; occurrences are created through
        ' IfcChiller.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(496526))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcChillerType attribute "PredefinedType".
    '' </summary>
    Public Property PredefinedType() As String
        Get 
            ' This column key differs from IfcChiller.PredefinedType, so the type and the
            ' occurrence keep separate values.
            Return GetStringValue(GetString(72596))
        End Get
        Set
            SetStringValueIfChanged(GetString(72596), value)
         End Set
    End Property

End Class

End Namespace
