' Exposes an IfcProjectedCRS row as an IfcCoordinateReferenceSystem with two string fields and one
' reference field. The reference field holds a row, which is wrapped through the model's factory
' when read.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcProjectedCRS
    Inherits IfcCoordinateReferenceSystem
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table = model.Tables(TableIds.IfcProjectedCRS)
        SetTable(table, False)
    End Sub

    Public Property MapProjection As String
        Get
            Return Me.GetStringValue(FieldIds.IfcProjectedCRS.MapProjection)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcProjectedCRS.MapProjection, value)
        End Set
    End Property

    Public Property MapZone As String
        Get
            Return Me.GetStringValue(FieldIds.IfcProjectedCRS.MapZone)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(FieldIds.IfcProjectedCRS.MapZone, value)
        End Set
    End Property

    Public Property MapUnit As IfcNamedUnit
        Get
            ' If the factory returns no wrapper, or the wrapper is not an IfcNamedUnit, the getter
            ' returns Nothing instead of throwing, so callers must check the result.
            Dim tmp = Me.Factory.GetWrapper(Me.GetReferencedRow(FieldIds.IfcProjectedCRS.MapUnit))
            If tmp IsNot Nothing AndAlso TypeOf tmp Is IfcNamedUnit Then
                Return DirectCast(tmp, IfcNamedUnit)
            End If
            Return Nothing
        End Get
        Set(value As IfcNamedUnit)
            ' Only value.Row is stored, so value must not be Nothing, because reading Row from
            ' Nothing raises a NullReferenceException.
            Me.SetReferencedRow(FieldIds.IfcProjectedCRS.MapUnit, value.Row)
        End Set
    End Property
End Class
End Namespace
