' Wraps a table row of water material properties: one nullable Boolean and six nullable doubles.
' Each is tied to its own numeric id and read or written through the base typed-value helpers. The
' nullable types let a caller read or pass no value; how Nothing is stored is left to those
' helpers.
Option Strict Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcWaterProperties
    Inherits IfcMaterialProperties

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables(1255738)
        SetTable(t, False)
    End Sub


    Public Property IsPotable() As Boolean?
        Get
            Return GetBooleanValue(1293054)
        End Get
        Set(value As Boolean?)
            ' Writes go through the IfChanged variant of the Boolean helper, the pattern every
            ' setter in this class follows.
            SetBooleanValueIfChanged(1293054, value)
        End Set
    End Property


    Public Property Hardness() As Double?
        Get
            Return GetDoubleValue(1293128)
        End Get
        Set(value As Double?)
            ' No range or unit check is made here, so Hardness and the other doubles accept any
            ' value, including negative ones.
            SetDoubleValueIfChanged(1293128, value)
        End Set
    End Property


    Public Property AlkalinityConcentration() As Double?
        Get
            Return GetDoubleValue(1293200)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(1293200, value)
        End Set
    End Property


    Public Property AcidityConcentration() As Double?
        Get
            Return GetDoubleValue(1293302)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(1293302, value)
        End Set
    End Property


    Public Property ImpuritiesContent() As Double?
        Get
            Return GetDoubleValue(1293398)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(1293398, value)
        End Set
    End Property


    Public Property PHLevel() As Double?
        Get
            ' The value is returned as stored; nothing here limits it to the usual pH range of 0
            ' to 14.
            Return GetDoubleValue(1293488)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(1293488, value)
        End Set
    End Property


    Public Property DissolvedSolidsContent() As Double?
        Get
            Return GetDoubleValue(1293558)
        End Get
        Set(value As Double?)
            SetDoubleValueIfChanged(1293558, value)
        End Set
    End Property


End Class
End Namespace
