Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Entity of goniometric light sources defines specific light distribution data for directional flux density.
    ''' </summary>
    Public Class IfcLightSourceGoniometric
        Inherits IfcLightSource

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Runs the base flag constructor first, then binds to the goniometric table.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(HyperLink.LightSourceGoniometricTable)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Where to position goniometric light source relative to the placement coordinate system.
        ''' </summary>
        Public Property Position() As IfcAxis2Placement3D
            Get
                ' Returns Nothing when the wrapper is not an IfcAxis2Placement3D, unlike the
                ' positional subtype, whose position is an IfcCartesianPoint.
                Return TryCast(GetWrapper(Me.GetReferencedRow(HyperLink.LightSourceGoniometric_Position)), IfcAxis2Placement3D)
            End Get
            Set(ByVal Value As IfcAxis2Placement3D)
                SetReferencedRow(HyperLink.LightSourceGoniometric_Position, Value.Row)
            End Set
        End Property


        ''' <summary>
        ''' Colour appearance of the goniometric light source.
        ''' </summary>
        Public Property ColourAppearance() As IfcColourRgb
            Get
                Return TryCast(GetWrapper(Me.GetReferencedRow(HyperLink.LightSourceGoniometric_ColourAppearance)), IfcColourRgb)
            End Get
            Set(ByVal Value As IfcColourRgb)
                ' As with every reference setter here, Value must be non-Nothing.
                SetReferencedRow(HyperLink.LightSourceGoniometric_ColourAppearance, Value.Row)
            End Set
        End Property


        ''' <summary>
        ''' Agreed value (through the data filing) for the total luminous flux to which the intensities of the file are normalized.
        ''' </summary>
        Public Property LuminousFlux() As Double?
            Get
                Return GetDoubleValue(HyperLink.LightSourceGoniometric_LuminousFlux)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(HyperLink.LightSourceGoniometric_LuminousFlux, Value)
            End Set
        End Property


        ''' <summary>
        ''' Enumerate the type of light source used in the real world from which the photometric data is derived
        ''' </summary>
        Public Property LightEmissionSource() As String
            Get
                ' Stored as free text; this class makes no enumeration check.
                Return GetStringValue(HyperLink.LightSourceGoniometric_LightEmissionSource)
            End Get
            Set(ByVal Value As String)
                SetStringValueIfChanged(HyperLink.LightSourceGoniometric_LightEmissionSource, Value)
            End Set
        End Property


        ''' <summary>
        ''' Use  IfcLightIntensityDistribution  to specify angular distribution of intensity.
        ''' </summary>
        Public Property LightDistributionDataSource() As Ifc2x3Base
            Get
                ' Untyped: returns whatever wrapper the row has, so callers must test its type,
                ' for example IfcLightIntensityDistribution.
                Return GetWrapper(Me.GetReferencedRow(HyperLink.LightSourceGoniometric_LightDistributionDataSource))
            End Get
            Set(ByVal Value As Ifc2x3Base)
                ' Any Ifc2x3Base is accepted, and nothing here restricts the referenced type;
                ' Nothing throws at Value.Row.
                SetReferencedRow(HyperLink.LightSourceGoniometric_LightDistributionDataSource, Value.Row)
            End Set
        End Property

    End Class

End Namespace
