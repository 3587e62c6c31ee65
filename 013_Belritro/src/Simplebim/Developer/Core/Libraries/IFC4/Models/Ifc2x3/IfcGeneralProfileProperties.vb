' Wraps a data-cube row holding general profile properties and exposes one nullable numeric
' column. It also keeps a protected rowless constructor so that derived wrappers can bind their
' own table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcGeneralProfileProperties
    Inherits IfcProfileProperties

    Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Passes the flag through to IfcProfileProperties, letting a derived class start without a
    ''' row.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Sub New(model as Model)
        MyBase.New(True)
        Dim o As Table = model.Tables("")
        SetTable(o, False)
    End Sub


    ''' <summary>
    ''' Nothing means no weight is stored; a stored 0.0 comes back as a value that has HasValue set.
    ''' </summary>
    Public Property PhysicalWeight As System.Nullable(Of Double)
        Get
            Return GetDoubleValue("PhysicalWeight")
        End Get
        Set(value As System.Nullable(Of Double))
            SetDoubleValueIfChanged("PhysicalWeight", value)
        End Set
    End Property

End Class

End Namespace
