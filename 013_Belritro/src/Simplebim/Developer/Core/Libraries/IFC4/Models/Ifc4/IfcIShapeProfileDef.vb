Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' I-shaped section defined by seven dimensions. No range or consistency check happens here; each
''' value goes straight to SetMeasureValueIfChanged.
''' </summary>
Public Class IfcIShapeProfileDef
    Inherits IfcParameterizedProfileDef

    ''' <summary>
    ''' Wraps an existing row, unlike the Model overload below, which starts without a row and then
    ''' binds a table by name.
    ''' </summary>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The key "Ifc4IShapeProfileDef" is the only link between this class and its table in
    ''' model.Tables, so it must match the name the model registers.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Me.SetTable(model.Tables("Ifc4IShapeProfileDef"), False)
    End Sub

    ''' <summary>
    ''' Each property below stores its value under a string key equal to its own name. A getter and
    ''' its setter must share that key, or a value that was set would not be read back.
    ''' </summary>
    Public Property OverallWidth As Double?
        Get
            Return Me.GetMeasureValue("OverallWidth")
        End Get
        Set(ByVal Value As Double?)

            Me.SetMeasureValueIfChanged("OverallWidth", Value)
        End Set
    End Property

    Public Property OverallDepth As Double?
        Get
            ' OverallDepth has the same shape as OverallWidth. Only the key string tells the two
            ' apart, so a typo in it would silently swap or lose a dimension.
            Return Me.GetMeasureValue("OverallDepth")
        End Get
        Set(ByVal Value As Double?)

            Me.SetMeasureValueIfChanged("OverallDepth", Value)
        End Set
    End Property

    Public Property WebThickness As Double?
        Get
            Return Me.GetMeasureValue("WebThickness")
        End Get
        Set(ByVal Value As Double?)

            Me.SetMeasureValueIfChanged("WebThickness", Value)
        End Set
    End Property

    Public Property FlangeThickness As Double?
        Get
            Return Me.GetMeasureValue("FlangeThickness")
        End Get
        Set(ByVal Value As Double?)

            Me.SetMeasureValueIfChanged("FlangeThickness", Value)
        End Set
    End Property

    ''' <summary>
    ''' In IFC4, FilletRadius, FlangeEdgeRadius and FlangeSlope are optional while the four
    ''' dimensions above are required. Double? still lets any of them be Nothing.
    ''' </summary>
    Public Property FilletRadius As Double?
        Get
            ' The getter returns Nothing when GetMeasureValue yields no value. Callers must handle
            ' the empty case for the three optional dimensions.
            Return Me.GetMeasureValue("FilletRadius")
        End Get
        Set(ByVal Value As Double?)

            Me.SetMeasureValueIfChanged("FilletRadius", Value)
        End Set
    End Property

    Public Property FlangeEdgeRadius As Double?
        Get
            Return Me.GetMeasureValue("FlangeEdgeRadius")
        End Get
        Set(ByVal Value As Double?)

            Me.SetMeasureValueIfChanged("FlangeEdgeRadius", Value)
        End Set
    End Property

    Public Property FlangeSlope As Double?
        Get
            ' FlangeSlope goes through the same measure accessors as the lengths, so this class
            ' applies no angle or unit conversion to it.
            Return Me.GetMeasureValue("FlangeSlope")
        End Get
        Set(ByVal Value As Double?)

            Me.SetMeasureValueIfChanged("FlangeSlope", Value)
        End Set
    End Property

End Class
End Namespace
