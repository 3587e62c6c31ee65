Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Solid formed by sweeping around a curve with certain thickness</summary>
''' <remarks>The disk is swept along the directrix, curve, to form the resulting solid.
''' Inverse attributes are:
''' NONE</remarks>
Public Class IfcSweptDiskSolid
  Inherits IfcSolidModel
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  Public Sub New(model As Model)
    ' The Boolean base constructor is used so that this class binds the IfcSweptDiskSolid table
    ' itself.
    MyBase.New(True)
    SetTable(model.Tables("IfcSweptDiskSolid"), False)
  End Sub
  ''' <summary>Curve, which defines the centreline, along which the disk is swept.</summary>
  Public Property Directrix As IfcCurve
    Get
      ' Returns Nothing unless the referenced row wraps an IfcCurve.
      Dim row = GetReferencedRow(992366)
      Dim wrapper = Factory.GetWrapper(row)
      If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCurve Then
        Return DirectCast(wrapper, IfcCurve)
      End If
      Return Nothing
    End Get
    Set
      ' Value must not be Nothing, because its Row is read directly.
      SetReferencedRow(992366, Value.Row)
    End Set
  End Property

  ''' <summary>Start parameter of sweeping the disk along the directrix.</summary>
  Public Property StartParam As Double?
    Get
      Return GetDoubleValue(992580)
    End Get
    Set
      ' StartParam and EndParam are stored independently. Nothing here checks their order against
      ' each other.
      SetDoubleValueIfChanged(992580, Value)
    End Set
  End Property

  ''' <summary>End parameter of sweeping the disk along the directrix</summary>
  Public Property EndParam As Double?
    Get
      Return GetDoubleValue(992654)
    End Get
    Set
      SetDoubleValueIfChanged(992654, Value)
    End Set
  End Property

End Class
End Namespace
