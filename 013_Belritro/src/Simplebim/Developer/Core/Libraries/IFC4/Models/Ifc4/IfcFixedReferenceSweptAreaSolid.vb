' Wraps a Data Cube row as a swept area solid with a directrix curve, a fixed reference direction
' and two optional parameters. Reference properties resolve the stored row through
' Factory.GetWrapper and a type check, while the scalar ones read and write the row by fixed field
' keys.
Option Explicit On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
  ''' <summary>
  ''' An area solid that is created by sweeping a surface along a directrix curve.
  ''' </summary>
  Public Class IfcFixedReferenceSweptAreaSolid
    Inherits IfcSweptAreaSolid

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Runs the Boolean base constructor first, then attaches the table that model.Tables holds
    ''' under key 470788.
    ''' </summary>
    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim tableIfcFixedReferenceSweptAreaSolid As Table = model.Tables.Item(470788)
      Me.SetTable(tableIfcFixedReferenceSweptAreaSolid, False)
    End Sub

    Public Property Directrix As IfcCurve
      Get
        ' Returns Nothing when the stored reference has no wrapper or wraps a type other than
        ' IfcCurve, rather than raising a cast error.
        Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow(23850))
        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcCurve Then
          Return DirectCast(wrapper, IfcCurve)
        Else
          Return Nothing
        End If
      End Get

      Set(ByVal value As IfcCurve)
        ' value must not be Nothing, since its Row is read to store the reference; the
        ' FixedReference setter has the same rule.
        Me.SetReferencedRow(23850, value.Row)
      End Set
    End Property

    Public Property StartParam As Double?
      Get
        Return Me.GetDoubleValue(114118)
      End Get

      Set(ByVal value As Double?)
        Me.SetDoubleValueIfChanged(114118, value)
      End Set
    End Property

    Public Property EndParam As Double?
      Get
        Return Me.GetDoubleValue(28034)
      End Get

      Set(ByVal value As Double?)
        Me.SetDoubleValueIfChanged(28034, value)
      End Set
    End Property

    Public Property FixedReference As IfcDirection
      Get
        Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow(31794))
        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcDirection Then
          Return DirectCast(wrapper, IfcDirection)
        Else
          Return Nothing
        End If
      End Get

      Set(ByVal value As IfcDirection)
        Me.SetReferencedRow(31794, value.Row)
      End Set
    End Property

  End Class

End Namespace
