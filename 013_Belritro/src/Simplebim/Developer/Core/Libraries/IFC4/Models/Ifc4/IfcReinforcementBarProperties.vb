' Wraps a data-cube row of reinforcement bar properties and maps each property to one column of
' that row. Numeric values go through the measure helpers as nullable doubles, and text values go
' through the string helpers. No value is cached on the object. The model constructor passes True
' to the base and binds to the table found under ifcEntityName, and the row constructor wraps an
' existing row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Partial Public Class IfcReinforcementBarProperties
	Inherits IfcPreDefinedProperties

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

	Public Sub New(ByVal model As Model)
		MyBase.New(True)

            'do not set any special properties to the model
            Dim table As Table = model.Tables(ifcEntityName)
            SetTable(table, False)
    End Sub

	''' <summary>
	''' This setter uses the implicit Value parameter, whose type is the property's Nullable(Of
	''' Double).
	''' </summary>
	Public Property TotalCrossSectionArea As Nullable(Of Double)
	  Get
		  Return GetMeasureValue(ifcreinforcementbarproperties_totalcrosssectionarea)
	  End Get
	  Set
		  Call SetMeasureValueIfChanged(ifcreinforcementbarproperties_totalcrosssectionarea, Value)
	  End Set
	End Property
    ''' <summary>
    ''' SteelGrade and BarSurface are free strings that go through the same string helpers, each
    ''' keyed to its own column.
    ''' </summary>
    Public Property SteelGrade As String
        Get
            Return GetStringValue(ifcreinforcementbarproperties_steelgrade)
        End Get
        Set(ByVal value As String)
            Call SetStringValueIfChanged(ifcreinforcementbarproperties_steelgrade, value)
        End Set
    End Property

    Public Property BarSurface As String
        Get
            Return GetStringValue(ifcreinforcementbarproperties_barsurface)
        End Get
        Set(ByVal value As String)
            Call SetStringValueIfChanged(ifcreinforcementbarproperties_barsurface, value)
        End Set
    End Property

    ''' <summary>
    ''' EffectiveDepth and NominalBarDiameter use the same measure helpers as the cross-section area
    ''' and differ only in the column key.
    ''' </summary>
    Public Property EffectiveDepth As Nullable(Of Double)
        Get
            Return GetMeasureValue(ifcreinforcementbarproperties_effectivedepth)
        End Get
        Set(ByVal value As Nullable(Of Double))
            Call SetMeasureValueIfChanged(ifcreinforcementbarproperties_effectivedepth, value)
        End Set
    End Property

    Public Property NominalBarDiameter As Nullable(Of Double)
        Get
            Return GetMeasureValue(ifcreinforcementbarproperties_nominalbardiameter)
        End Get
        Set(ByVal value As Nullable(Of Double))
            Call SetMeasureValueIfChanged(ifcreinforcementbarproperties_nominalbardiameter, value)
        End Set
    End Property
    ''' <summary>
    ''' BarCount has no access modifier, which makes it Public in a Visual Basic class. It is stored
    ''' as a measure value of type Nullable(Of Double).
    ''' </summary>
    Property BarCount As Nullable(Of Double)
        Get
            Return GetMeasureValue(ifcreinforcementbarproperties_barcount)
        End Get
        Set(ByVal value As Nullable(Of Double))
            Call SetMeasureValueIfChanged(ifcreinforcementbarproperties_barcount, value)
        End Set
    End Property
End Class
End Namespace
