Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>The definition of a row in a table, including the value type, the list of values, and the header mark.</summary>
''' <remarks>A table consists of rows, and each row has a specification of the row contents.
''' IfcTableRow shall be either a heading row or a row with values. Heading rows are identified as rows with the
''' IsHeading attribute set to TRUE.
''' Inverse attributes are:
''' NONE</remarks>
Public Class IfcTableRow
  Inherits Ifc2x3Base
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  Public Sub New(model As Model)
    ' Binds the IfcTableRow table directly through the parameterless base constructor.
    MyBase.New()
    SetTable(model.Tables("IfcTableRow"), False)
  End Sub
  ''' <summary>Identifies the row as heading row</summary>
  Public Property IsHeading As Boolean?
    Get
      ' Heading and value rows are told apart only by this flag.
      Return GetBooleanValue(993994)
    End Get
    Set
      SetBooleanValueIfChanged(993994, Value)
    End Set
  End Property

End Class
End Namespace
