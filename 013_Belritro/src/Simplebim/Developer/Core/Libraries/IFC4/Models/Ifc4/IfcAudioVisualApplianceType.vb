' Wraps the type-object row for audio-visual appliances and exposes its predefined type as a
' string column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcAudioVisualApplianceType
  Inherits IfcFlowTerminalType

  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  ''' <summary>
  ''' Chains to the base's Boolean constructor, then binds the wrapper to the appliance-type table,
  ''' which is looked up by name in the model.
  ''' </summary>
  Public Sub New(model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables("ifcaudiovisualapplianceType")
    SetTable(table, False)
  End Sub

  Public Property PredefinedType() As String
    Get
      Return GetStringValue("predefinedtype")
    End Get
    Set(ByVal value As String)
      SetStringValueIfChanged("predefinedtype", value)
    End Set
  End Property

End Class

End Namespace
