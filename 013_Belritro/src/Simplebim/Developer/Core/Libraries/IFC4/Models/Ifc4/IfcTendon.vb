' Wraps one data-model row of the tendon table as a typed object whose properties read and write
' that row's columns directly and keep no state of their own. A caller either wraps a row it
' already has or, given a Model, creates a wrapper bound to the tendon table. Each property
' forwards to a base-class getter and setter pair chosen by value kind, keyed by an IfcTableD
' column constant.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTendon
        Inherits IfcReinforcingElement

        ''' <summary>
        ''' Wraps an existing row, which goes to the base constructor unchanged.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            ' The base is built with the True flag first, and only afterwards does SetTable bind
            ' this wrapper to the tendon table looked up in the given model.
            MyBase.New(True)
            Dim table = model.Tables(IfcTableD.TENDON)
            SetTable(table, False)
        End Sub

        Public Property [PredefinedType] As String
        Get
            Return GetStringValue(IfcTableD.TENDON_PREDEFINED_TYPE)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TENDON_PREDEFINED_TYPE, value)
        End Set
        End Property
        ''' <summary>
        ''' Measure columns use GetMeasureValue with SetMeasureValueIfChanged, while TensionForce,
        ''' PreStress and FrictionCoefficient use the plain Double pair. Every property here uses
        ''' one matching pair for both get and set, so a column is read the same way it is written.
        ''' </summary>
        Public Property [NominalDiameter] As Double?
        Get
            Return GetMeasureValue(IfcTableD.TENDON_NOMINAL_DIAMETER)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IfcTableD.TENDON_NOMINAL_DIAMETER, value)
        End Set
        End Property
        Public Property [CrossSectionArea] As Double?
        Get
            Return GetMeasureValue(IfcTableD.TENDON_CROSS_SECTION_AREA)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IfcTableD.TENDON_CROSS_SECTION_AREA, value)
        End Set
        End Property
        Public Property [TensionForce] As Double?
        Get
            Return GetDoubleValue(IfcTableD.TENDON_TENSION_FORCE)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(IfcTableD.TENDON_TENSION_FORCE, value)
        End Set
        End Property
        Public Property [PreStress] As Double?
        Get
            Return GetDoubleValue(IfcTableD.TENDON_PRE_STRESS)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(IfcTableD.TENDON_PRE_STRESS, value)
        End Set
        End Property
        Public Property [FrictionCoefficient] As Double?
        Get
            Return GetDoubleValue(IfcTableD.TENDON_FRICTION_COEFFICIENT)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(IfcTableD.TENDON_FRICTION_COEFFICIENT, value)
        End Set
        End Property
        Public Property [AnchorageSlip] As Double?
        Get
            Return GetMeasureValue(IfcTableD.TENDON_ANCHORAGE_SLIP)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IfcTableD.TENDON_ANCHORAGE_SLIP, value)
        End Set
        End Property
        Public Property [MinCurvatureRadius] As Double?
        Get
            Return GetMeasureValue(IfcTableD.TENDON_MIN_CURVATURE_RADIUS)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IfcTableD.TENDON_MIN_CURVATURE_RADIUS, value)
        End Set
        End Property
    End Class
End Namespace
