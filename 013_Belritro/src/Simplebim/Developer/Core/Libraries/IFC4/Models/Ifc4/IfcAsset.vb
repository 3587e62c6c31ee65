' Wraps an asset-group row that holds an identifier, a date string, and references to cost values,
' a person and two untyped parties. Typed references are resolved through the shared wrapper
' factory and checked against the expected wrapper type. String fields go straight through the
' row's string helpers. Every reference setter reads the given object's Row, so each one needs a
' non-Nothing argument.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcAsset
  Inherits IfcGroup

  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  ''' <summary>
  ''' Chains to the base's Boolean constructor, then binds the new wrapper to the asset table.
  ''' </summary>
  Public Sub New(model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables("ifcasset")
    SetTable(table, False)
  End Sub

  Public Property Identification() As String
    Get
      Return GetStringValue("identification")
    End Get
    Set(ByVal value As String)
      SetStringValueIfChanged("identification", value)
    End Set
  End Property

  Public Property OriginalValue() As IfcCostValue
    Get
      Dim objectValue As Ifc4Base
      objectValue = Ifc4Base.Factory.GetWrapper(GetReferencedRow("originalvalue"))
      ' Each cost-value property returns Nothing both when no row is referenced and when the row
      ' wraps as a different type, so callers cannot tell those two cases apart here.
      If objectValue IsNot Nothing AndAlso TypeOf objectValue Is IfcCostValue Then
        Return DirectCast(objectValue, IfcCostValue)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As IfcCostValue)
      ' Several cost properties may reference the same cost-value row; nothing in this class
      ' requires them to differ.
      SetReferencedRow("originalvalue", value.Row)
    End Set
  End Property

  Public Property CurrentValue() As IfcCostValue
    Get
      Dim objectValue As Ifc4Base
      objectValue = Ifc4Base.Factory.GetWrapper(GetReferencedRow("currentvalue"))
      If objectValue IsNot Nothing AndAlso TypeOf objectValue Is IfcCostValue Then
        Return DirectCast(objectValue, IfcCostValue)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As IfcCostValue)
      SetReferencedRow("currentvalue", value.Row)
    End Set
  End Property

  Public Property TotalReplacementCost() As IfcCostValue
    Get
      Dim objectValue As Ifc4Base
      objectValue = Ifc4Base.Factory.GetWrapper(GetReferencedRow("totalreplacementcost"))
      If objectValue IsNot Nothing AndAlso TypeOf objectValue Is IfcCostValue Then
        Return DirectCast(objectValue, IfcCostValue)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As IfcCostValue)
      SetReferencedRow("totalreplacementcost", value.Row)
    End Set
  End Property

  ''' <summary>
  ''' Owner and User are typed as the base wrapper, so any wrapper is returned or accepted with no
  ''' type check.
  ''' </summary>
  Public Property Owner() As Ifc4Base
    Get
      Return Ifc4Base.Factory.GetWrapper(GetReferencedRow("owner"))
    End Get
    Set(ByVal value As Ifc4Base)
      SetReferencedRow("owner", value.Row)
    End Set
  End Property

  Public Property User() As Ifc4Base
    Get
      Return Ifc4Base.Factory.GetWrapper(GetReferencedRow("user"))
    End Get
    Set(ByVal value As Ifc4Base)
      SetReferencedRow("user", value.Row)
    End Set
  End Property

  Public Property ResponsiblePerson() As IfcPerson
    Get
      Dim objectValue As Ifc4Base
      objectValue = Ifc4Base.Factory.GetWrapper(GetReferencedRow("responsibleperson"))
      ' A referenced row that wraps as anything other than a person yields Nothing.
      If objectValue IsNot Nothing AndAlso TypeOf objectValue Is IfcPerson Then
        Return DirectCast(objectValue, IfcPerson)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As IfcPerson)
      SetReferencedRow("responsibleperson", value.Row)
    End Set
  End Property

  ''' <summary>
  ''' The date is held as a plain string; no parsing or format check happens in this wrapper.
  ''' </summary>
  Public Property IncorporationDate() As String
    Get
      Return GetStringValue("incorporationdate")
    End Get
    Set(ByVal value As String)
      SetStringValueIfChanged("incorporationdate", value)
    End Set
  End Property

  Public Property DepreciatedValue() As IfcCostValue
    Get
      Dim objectValue As Ifc4Base
      objectValue = Ifc4Base.Factory.GetWrapper(GetReferencedRow("depreciatedvalue"))
      If objectValue IsNot Nothing AndAlso TypeOf objectValue Is IfcCostValue Then
        Return DirectCast(objectValue, IfcCostValue)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As IfcCostValue)
      SetReferencedRow("depreciatedvalue", value.Row)
    End Set
  End Property

End Class

End Namespace
