' Abstract wrapper for coordinate operations holding a source and a target reference. SourceCRS
' returns whatever wrapper the factory produces, while TargetCRS is narrowed to
' IfcCoordinateReferenceSystem, and both setters store value.Row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public MustInherit Class IfcCoordinateOperation
  Inherits Ifc4Base

#Region "Constructors"

  Protected Sub New(row As Row)
    MyBase.New(row)
  End Sub

  ''' <summary>
  ''' This flag constructor does not forward dummy; it calls the parameterless base constructor.
  ''' </summary>
  Protected Sub New(dummy As Boolean)
    MyBase.New()
  End Sub
#End Region

#Region "Properties"
  Public Property SourceCRS As Ifc4Base
    Get
      ' There is no type check here: any wrapper the factory returns, or Nothing, is passed back
      ' as it is.
      Return Factory.GetWrapper(GetReferencedRow("SourceCRS"))
    End Get
    Set(value As Ifc4Base)
      SetReferencedRow("SourceCRS", value.Row)
    End Set
  End Property

  Public Property TargetCRS As IfcCoordinateReferenceSystem
    Get
      Dim wrapper = Factory.GetWrapper(GetReferencedRow("TargetCRS"))
      If (Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcCoordinateReferenceSystem) Then
        Return DirectCast(wrapper, IfcCoordinateReferenceSystem)
      Else
        Return Nothing
      End If
    End Get
    Set(value As IfcCoordinateReferenceSystem)
      SetReferencedRow("TargetCRS", value.Row)
    End Set
  End Property
#End Region

End Class

End Namespace
