Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Abstract base for light sources; it has no constructor taking a model, so each subclass
    ''' binds its own table.
    ''' </summary>
    Public MustInherit Class IfcLightSource
        Inherits IfcGeometricRepresentationItem

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLightSource with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLightSource table.</param>
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Called by subclass model constructors before they set their table; the flag is only
        ''' passed on to the base.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region

        ''' <summary>
        ''' Gets or sets the Name (attribute). A word or phrase by which the light source is known.
        ''' </summary>
        Public Property Name() As String
            Get
                Return GetStringValue("Name")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Name", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the LightColour (attribute). Source colour of light given in the red/green/blue (RGB) intensities relative to the maximum intensity for that colour component.
        ''' </summary>
        Public Property LightColour() As IfcColourRgb
            Get
                Dim wrp = Factory.GetWrapper(GetReferencedRow("LightColour"))
                ' Returns Nothing when no colour row is referenced or when the row wraps a type
                ' other than IfcColourRgb.
                If (wrp IsNot Nothing AndAlso TypeOf wrp Is IfcColourRgb) Then
                    Return TryCast(wrp, IfcColourRgb)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcColourRgb)
                ' .Row is read from the value, so passing Nothing throws a NullReferenceException.
                SetReferencedRow("LightColour", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the AmbientIntensity (attribute). Ratio of the ambient luminous intensity to the unit intensity for each colour.
        ''' </summary>
        Public Property AmbientIntensity() As Double?
            Get
                ' Nothing means the attribute has no value. IFC gives both intensities as
                ' normalised ratios from 0 to 1.
                Return GetDoubleValue("AmbientIntensity")
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged("AmbientIntensity", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Intensity (attribute). Ratio of the luminous intensity to the unit intensity for each colour.
        ''' </summary>
        Public Property Intensity() As Double?
            Get
                Return GetDoubleValue("Intensity")
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged("Intensity", value)
            End Set
        End Property
    End Class

End Namespace
