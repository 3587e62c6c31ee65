' Wraps an IfcLightDistributionData row holding two lists of Double, read and written through the
' base class's list accessors, with new instances bound to the model's table of that name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcLightDistributionData
    Inherits Ifc2x3Base
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
Sub New(ByVal model As Model)
        MyBase.New()
        Dim table As Table = model.Tables("IfcLightDistributionData")
        Me.SetTable(table, False)
    End Sub
     Public Property SecondaryPlaneAngle As List(Of Double)
        Get
            Return MyBase.GetMeasureValueList("SecondaryPlaneAngle")
        End Get
        Set(value As List(Of Double))
            MyBase.SetMeasureValueList("SecondaryPlaneAngle", value)
        End Set
    End Property
     ''' <summary>
     ''' Unlike SecondaryPlaneAngle, which uses the measure-value accessors, this list uses the
     ''' double-value accessors, so keep each column's get and set on the same pair.
     ''' </summary>
     Public Property LuminousIntensity As List(Of Double)
        Get
            Return MyBase.GetDoubleValueList("LuminousIntensity")
        End Get
        Set(value As List(Of Double))
            MyBase.SetDoubleValueList("LuminousIntensity", value)
        End Set
    End Property
End Class
End Namespace
