Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>General surface texture definition</summary>
''' <remarks>This is the general surface texture definition for the association of an image to a surface. The image might be used
''' for bump mapping, surface texture, reflection mapping or refraction mapping.
''' Inverse attributes are:
''' NONE</remarks>
Public MustInherit Class IfcSurfaceTexture
  Inherits Ifc2x3Base
  ''' <summary>
  ''' Only subclasses construct this type. The Boolean overload ignores its flag and binds no table,
  ''' so the subclass must bind one.
  ''' </summary>
  Protected Sub New(row As Row)
    MyBase.New(row)
  End Sub
  Protected Sub New(dummy As Boolean)
    MyBase.New()
  End Sub
  Public Property RepeatS As Boolean?
    Get
      Return GetBooleanValue(909148)
    End Get
    Set
      SetBooleanValueIfChanged(909148, Value)
    End Set
  End Property

  Public Property RepeatT As Boolean?
    Get
      Return GetBooleanValue(909216)
    End Get
    Set
      SetBooleanValueIfChanged(909216, Value)
    End Set
  End Property

  Public Property TextureType As String
    Get
      Return GetStringValue(1260238)
    End Get
    Set
      SetStringValueIfChanged(1260238, Value)
    End Set
  End Property

  Public Property TextureTransform As IfcCartesianTransformationOperator2D
    Get
      ' Returns Nothing when the reference is missing or wraps a type other than
      ' IfcCartesianTransformationOperator2D.
      Dim row = GetReferencedRow(909284)
      Dim wrapper = Factory.GetWrapper(row)
      If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCartesianTransformationOperator2D Then
        Return DirectCast(wrapper, IfcCartesianTransformationOperator2D)
      End If
      Return Nothing
    End Get
    Set
      ' Value must not be Nothing, because its Row is read directly. The same applies to every
      ' reference setter here.
      SetReferencedRow(909284, Value.Row)
    End Set
  End Property

End Class
End Namespace
