' Mechanical material properties wrapper with five nullable numeric columns on top of the
' inherited material reference. Its three constructors wrap an existing row, bind a new instance
' to this class's table, or, for subclasses, skip binding so they can choose a different table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcMechanicalMaterialProperties : Inherits IfcMaterialProperties

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Passes the flag straight up to IfcMaterialProperties. The concrete and steel subclasses
        ''' depend on this overload so they are not bound to this class's table before their own.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' Binds to this class's table. A subclass that chained to this constructor and then
            ' set its own table would have SetTable run twice.
            Dim table = model.Tables(ProtectedStrings.Get(1252498))
            SetTable(table, False)
        End Sub

        Public Property DynamicViscosity As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1281400))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1281400), value)
            End Set
        End Property

        Public Property YoungModulus As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1281514))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1281514), value)
            End Set
        End Property

        Public Property ShearModulus As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1281620))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1281620), value)
            End Set
        End Property

        Public Property PoissonRatio As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1281726))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1281726), value)
            End Set
        End Property

        Public Property ThermalExpansionCoefficient As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1281832))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1281832), value)
            End Set
        End Property

    End Class

End Namespace
