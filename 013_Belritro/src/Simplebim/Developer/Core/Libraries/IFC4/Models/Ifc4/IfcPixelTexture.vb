' Wraps an IfcPixelTexture entity and exposes Width, Height and ColourComponents as Integer?
' values. Each value is read and written through its own ModelSchema column key on the wrapped
' row. New entities are attached to the IfcPixelTexture table, while existing ones wrap a given
' row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPixelTexture
    ''' 
    '''     IfcPixelTexture
    '''     SUBTYPE OF (IfcSurfaceTexture);
    '''     Width : IfcInteger;
    '''     Height : IfcInteger;
    '''     ColourComponents : IfcInteger;
    ''' 
    ''' </summary>
    Public Class IfcPixelTexture
        Inherits IfcSurfaceTexture

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The Boolean base constructor is chosen so no row is required. The IfcPixelTexture table
        ''' is then selected for the new entity.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPixelTexture)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Attribute Width : IfcInteger
        ''' </summary>
        Public Property Width() As Integer?
            get
                ' Returns Integer?, which allows no value, so callers must handle Nothing before
                ' using the width in arithmetic.
                Return GetIntegerValue(ModelSchema.IfcPixelTextureWidth)
            end get
            set(value As Integer?)
                ' Nothing is passed straight through to SetIntegerValueIfChanged. There is no
                ' range check here, so zero or negative widths are not rejected by this class.
                SetIntegerValueIfChanged(ModelSchema.IfcPixelTextureWidth, value)
            end set
        End Property
        ''' <summary>
        ''' Attribute Height : IfcInteger
        ''' </summary>
        Public Property Height() As Integer?
            get
                Return GetIntegerValue(ModelSchema.IfcPixelTextureHeight)
            end get
            set(value As Integer?)
                SetIntegerValueIfChanged(ModelSchema.IfcPixelTextureHeight, value)
            end set
        End Property
        ''' <summary>
        ''' Attribute ColourComponents : IfcInteger
        ''' </summary>
        Public Property ColourComponents() As Integer?
            get
                ' The count is kept as a bare integer with no bound checked in this class. The
                ' same holds for its setter.
                Return GetIntegerValue(ModelSchema.IfcPixelTextureColourComponents)
            end get
            set(value As Integer?)
                SetIntegerValueIfChanged(ModelSchema.IfcPixelTextureColourComponents, value)
            end set
        End Property


    End Class
End Namespace
