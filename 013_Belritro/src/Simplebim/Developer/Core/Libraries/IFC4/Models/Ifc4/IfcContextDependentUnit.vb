' Wrapper for a context-dependent named unit that adds a Name text attribute. It can wrap an
' existing row, or be created against the IfcContextDependentUnit table of a model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcContextDependentUnit
  Inherits IfcNamedUnit

#Region "Constructors"
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(model As Model)
    MyBase.New(True)
    Dim table = model.Tables("IfcContextDependentUnit")
    SetTable(table, False)
  End Sub
#End Region

#Region "Properties"
  Public Property Name As String
    Get
      Return GetStringValue("Name")
    End Get
    Set(value As String)
      SetStringValueIfChanged("Name", value)
    End Set
  End Property

#End Region

End Class

End Namespace
