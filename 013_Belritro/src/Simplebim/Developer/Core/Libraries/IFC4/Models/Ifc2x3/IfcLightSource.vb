Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A light source is a directive to emit electromagnetic radiation from particular point in 3D space. Several subtypes exist, which provide more detailed information on the type of light source (ambient, point, spot).
    ''' </summary>
    Public MustInherit Class IfcLightSource
        Inherits IfcGeometricRepresentationItem

        ''' <summary>
        ''' Wraps an existing row; the class is MustInherit, so only subtypes construct it.
        ''' </summary>
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Passes the flag upward without binding a table; subtype model constructors call this and
        ''' then call SetTable.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
            ' do nothing
        End Sub

        ''' <summary>
        ''' Name of the light source.
        ''' </summary>
        Public Property Name() As String
            Get
                Return GetStringValue(HyperLink.LightSource_Name)
            End Get
            Set(ByVal Value As String)
                SetStringValueIfChanged(HyperLink.LightSource_Name, Value)
            End Set
        End Property


        ''' <summary>
        ''' Use  IfcColourRgb  to specify color of light.
        ''' </summary>
        Public Property LightColour() As IfcColourRgb
            Get
                ' Returns Nothing when the referenced row's wrapper is not an IfcColourRgb.
                Return TryCast(GetWrapper(Me.GetReferencedRow(HyperLink.LightSource_LightColour)), IfcColourRgb)
            End Get
            Set(ByVal Value As IfcColourRgb)
                ' Value.Row is read without a check, so passing Nothing throws instead of clearing
                ' the colour.
                SetReferencedRow(HyperLink.LightSource_LightColour, Value.Row)
            End Set
        End Property


        ''' <summary>
        ''' Ambient intensity in percentage.
        ''' </summary>
        Public Property AmbientIntensity() As Double?
            Get
                Return GetDoubleValue(HyperLink.LightSource_AmbientIntensity)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(HyperLink.LightSource_AmbientIntensity, Value)
            End Set
        End Property

        ''' <summary>
        ''' Light intensity in percentage.
        ''' </summary>
        Public Property Intensity() As Double?
            Get
                ' This property does no range check on either percentage.
                Return GetDoubleValue(HyperLink.LightSource_Intensity)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(HyperLink.LightSource_Intensity, Value)
            End Set
        End Property

    End Class

End Namespace
