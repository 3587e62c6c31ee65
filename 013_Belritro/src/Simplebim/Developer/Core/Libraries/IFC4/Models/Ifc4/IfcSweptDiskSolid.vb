' Concrete wrapper for a solid swept along a curve. One referenced row holds the directrix curve,
' and four nullable Double columns hold the radii and the parameters. An instance either wraps an
' existing row or, when built from a Model, starts without a row and is then bound to this class's
' table. Subclasses use the protected Boolean constructor so they can bind to a different table.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcSweptDiskSolid
        Inherits IfcSolidModel

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(ByVal model As Model)
            ' Visual Basic requires the base call first, so the instance exists without a row
            ' before SetTable below binds it to this class's table.
            MyBase.New(True)

            Dim TheTable = model.Tables("_471590")
            SetTable(TheTable, False)
        End Sub

        Public Property Directrix As IfcCurve
            Get
                ' Yields Nothing if the referenced row has no wrapper or its wrapper is not an
                ' IfcCurve.
                Dim TheRow = GetReferencedRow("_24038")
                Dim Entity As Ifc4Base = Factory.GetWrapper(TheRow)
                If Entity IsNot Nothing AndAlso TypeOf Entity Is IfcCurve Then
                    Return DirectCast(Entity, IfcCurve)
                Else
                    Return Nothing
                End If

            End Get
            Set(ByVal value As IfcCurve)
                ' value.Row is read without a check, so assigning Nothing throws.
                SetReferencedRow("_24038", value.Row)

            End Set
        End Property


        Public Property Radius As Double?
            Get
                ' Radius and InnerRadius go through the measure accessors, while StartParam and
                ' EndParam go through the plain double accessors; keep each property on its own
                ' getter and setter pair.
                Return GetMeasureValue("_92674")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("_92674", value)
            End Set
        End Property

        Public Property InnerRadius As Double?
            Get
                Return GetMeasureValue("_41520")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("_41520", value)
            End Set
        End Property


        Public Property StartParam As Double?
            Get
                Return GetDoubleValue("_114310")
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged("_114310", value)
            End Set
        End Property


        Public Property EndParam As Double?
            Get
                Return GetDoubleValue("_28218")
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged("_28218", value)
            End Set
        End Property
    End Class

End Namespace
