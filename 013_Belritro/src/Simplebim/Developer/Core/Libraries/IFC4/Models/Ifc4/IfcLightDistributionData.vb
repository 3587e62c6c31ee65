Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' One main plane angle with a list of secondary plane angles and a list of luminous
    ''' intensities; derives directly from Ifc4Base.
    ''' </summary>
    Public Class IfcLightDistributionData
        Inherits Ifc4Base

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLightDistributionData with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLightDistributionData table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLightDistributionData class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            ' No base constructor is named, so Ifc4Base's parameterless constructor runs before
            ' SetTable.
            SetTable(model.Tables("IfcLightDistributionData"), False)
        End Sub
#End Region

        Public Property MainPlaneAngle() As Double?
            Get
                Return GetMeasureValue("MainPlaneAngle")
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged("MainPlaneAngle", value)
            End Set
        End Property

        ''' <summary>
        ''' In IFC this list and LuminousIntensity correspond by index, one intensity per secondary
        ''' angle, so keep them the same length. For example, angles 0, 15, 30 go with intensities
        ''' 120, 110, 90.
        ''' </summary>
        Public Property SecondaryPlaneAngle() As List(Of Double)
            Get
                Return GetMeasureValueList("SecondaryPlaneAngle")
            End Get
            Set(value As List(Of Double))
                SetMeasureValueList("SecondaryPlaneAngle", value)
            End Set
        End Property

        ''' <summary>
        ''' Angles go through the measure accessors and intensities through the plain double-list
        ''' ones; keep each getter paired with the setter of the same family.
        ''' </summary>
        Public Property LuminousIntensity() As List(Of Double)
            Get
                Return GetDoubleValueList("LuminousIntensity")
            End Get
            Set(value As List(Of Double))
                SetDoubleValueList("LuminousIntensity", value)
            End Set
        End Property
    End Class

End Namespace
