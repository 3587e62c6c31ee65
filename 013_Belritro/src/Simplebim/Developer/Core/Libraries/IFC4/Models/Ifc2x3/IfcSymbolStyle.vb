Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Definition of the presentation style of symbols.</summary>
''' <remarks>Inverse attributes are:
''' NONE</remarks>
Public Class IfcSymbolStyle
  Inherits IfcPresentationStyle
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  Public Sub New(model As Model)
    MyBase.New(True)
    SetTable(model.Tables("IfcSymbolStyle"), False)
  End Sub
  ''' <summary>Symbol style of the symbol.</summary>
  Public Property StyleOfSymbol As Ifc2x3Base
    Get
      ' There is no type filter here, unlike the other reference getters, so any wrapper that
      ' GetWrapper yields is returned as Ifc2x3Base.
      Return Factory.GetWrapper(GetReferencedRow(1291694))
    End Get
    Set
      ' Value must not be Nothing, because its Row is read directly.
      SetReferencedRow(1291694, Value.Row)
    End Set
  End Property

End Class
End Namespace
