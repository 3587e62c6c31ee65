' Wraps a data-cube row holding general material properties and exposes three numeric columns as
' nullable doubles. Each property passes straight through to the base class's typed getters and
' setters under its own column key. No value is converted or range-checked here, so whatever
' number is stored comes back unchanged.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcGeneralMaterialProperties
    Inherits IfcMaterialProperties

    Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Sub New(model as Model)
        MyBase.New(True)
        Dim o As Table = model.Tables("")
        SetTable(o, False)
    End Sub


    ''' <summary>
    ''' Nullable, so Nothing stands for "no value stored" and is distinct from 0.0. Callers must
    ''' check HasValue before reading Value.
    ''' </summary>
    Public Property MolecularWeight As System.Nullable(Of Double)
        Get
            Return GetDoubleValue("MolecularWeight")
        End Get
        Set(value As System.Nullable(Of Double))
            SetDoubleValueIfChanged("MolecularWeight", value)
        End Set
    End Property

    ''' <summary>
    ''' Same key-based pass-through as MolecularWeight. Nothing here limits the stored number to any
    ''' range.
    ''' </summary>
    Public Property Porosity As System.Nullable(Of Double)
        Get
            Return GetDoubleValue("Porosity")
        End Get
        Set(value As System.Nullable(Of Double))
            SetDoubleValueIfChanged("Porosity", value)
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the "MassDensity" column. No unit conversion happens in this class.
    ''' </summary>
    Public Property MassDensity As System.Nullable(Of Double)
        Get
            Return GetDoubleValue("MassDensity")
        End Get
        Set(value As System.Nullable(Of Double))
            SetDoubleValueIfChanged("MassDensity", value)
        End Set
    End Property

End Class

End Namespace
