' Concrete-specific material properties built on the mechanical properties class, so Material and
' the mechanical values can also be reached here. Each property reads or writes one column of the
' wrapped row, and the column name comes from ProtectedStrings. Numeric columns appear as nullable
' Double and text columns as String.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcMechanicalConcreteMaterialProperties : Inherits IfcMechanicalMaterialProperties

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' Calls the Boolean constructor instead of the base model constructor, so the object
            ' is bound only to the concrete table below and never first to the mechanical one.
            MyBase.New(True)
            Dim table = model.Tables(ProtectedStrings.Get(1252402))
            SetTable(table, False)
        End Sub

        Public Property CompressiveStrength As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1280732))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1280732), value)
            End Set
        End Property

        Public Property AdmixturesDescription As String
            Get
                Return GetStringValue(ProtectedStrings.Get(1280868))
            End Get
            Set(value As String)
                ' Text is passed through as given, with no trimming or validation in this class.
                SetStringValueIfChanged(ProtectedStrings.Get(1280868), value)
            End Set
        End Property

        Public Property Workability As String
            Get
                Return GetStringValue(ProtectedStrings.Get(1281008))
            End Get
            Set(value As String)
                SetStringValueIfChanged(ProtectedStrings.Get(1281008), value)
            End Set
        End Property

        Public Property ProtectivePoreRatio As Double?
            Get
                Return GetDoubleValue(ProtectedStrings.Get(1281128))
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged(ProtectedStrings.Get(1281128), value)
            End Set
        End Property

        Public Property WaterImpermeability As String
            Get
                Return GetStringValue(ProtectedStrings.Get(1281264))
            End Get
            Set(value As String)
                SetStringValueIfChanged(ProtectedStrings.Get(1281264), value)
            End Set
        End Property

    End Class
End Namespace
