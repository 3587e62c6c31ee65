Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcChiller
 Inherits IfcEnergyConversionDevice

   Public Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   '' <summary>
    '' Creates a new IfcChiller entity in the specified model. 
    '' </summary>
    '' <param name="model">Model where the IfcChiller entity shall be created.</param>
    Public Sub New(ByVal model As Model)
        ' The new row goes into the chiller occurrence table, which is apart from the
        ' IfcChillerType table.
        MyBase.New(True) 
        Dim table As Table = model.Tables(GetString(496492))
        SetTable(table, False)
    End Sub

    '' <summary>
    '' Gets or sets the IfcChiller attribute "PredefinedType".
    '' </summary>
    Public Property PredefinedType() As String
        Get 
            ' PredefinedType is held as a plain string, and this wrapper does not check it against
            ' any enumeration.
            Return GetStringValue(GetString(72532))
        End Get
        Set
            SetStringValueIfChanged(GetString(72532), value)
         End Set
    End Property

End Class

End Namespace
