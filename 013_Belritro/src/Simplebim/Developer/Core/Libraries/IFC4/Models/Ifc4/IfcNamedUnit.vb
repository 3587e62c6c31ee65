' Abstract base for named-unit wrappers. It holds two attributes shared by its subclasses:
' Dimensions, resolved through Factory from a referenced row, and UnitType, stored as a string.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public MustInherit Class IfcNamedUnit : Inherits Ifc4Base

    Protected Sub New(row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The flag is never read. This overload only lets subclasses build an instance without a row
    ''' and then attach a table themselves.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
    End Sub

    Public Property Dimensions As IfcDimensionalExponents
      Get
        Dim wrapper = Factory.GetWrapper(GetReferencedRow(23538))
        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcDimensionalExponents Then
          Return CType(wrapper, IfcDimensionalExponents)
        Else
          Return Nothing
        End If
      End Get
      Set(value As IfcDimensionalExponents)
        ' Needs a non-Nothing value, because its Row is stored as the referenced row.
        SetReferencedRow(23538, value.Row)
      End Set
    End Property

    Public Property UnitType As String
      Get
        Return GetStringValue(126838)
      End Get
      Set
        SetStringValueIfChanged(126838, Value)
      End Set
    End Property

  End Class

End Namespace
