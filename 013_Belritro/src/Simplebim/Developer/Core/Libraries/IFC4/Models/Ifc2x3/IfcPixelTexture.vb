' Wraps a data-cube row as a pixel texture, reading and writing its width, height and colour
' component count through property definitions held on the class. One constructor adopts an
' existing row; the other creates an empty instance bound to this class's table in the model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public Class IfcPixelTexture
        Inherits IfcSurfaceTexture

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        '''  <summary> Create a new empty instance of a IfcPixelTexture </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean base constructor builds the object without a row, so the table must be
            ' attached straight afterwards through SetTable.
            MyBase.New(True)
            ' The model is expected to hold a table under this class's DefaultTableName.
            Dim table As Table = model.Tables(IfcPixelTexture.DefaultTableName)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' The value is nullable, so callers must handle Nothing from the getter. Height and
        ''' ColourComponents follow the same get and set pattern with their own property
        ''' definitions.
        ''' </summary>
        Public Property Width As Integer?
            Get
                Return GetIntegerValue(IfcPixelTexture.PropDefWidth)
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged(IfcPixelTexture.PropDefWidth, value)
            End Set
        End Property

        Public Property Height As Integer?
            Get
                Return GetIntegerValue(IfcPixelTexture.PropDefHeight)
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged(IfcPixelTexture.PropDefHeight, value)
            End Set
        End Property

        Public Property ColourComponents As Integer?
            Get
                Return GetIntegerValue(IfcPixelTexture.PropDefColourComponents)
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged(IfcPixelTexture.PropDefColourComponents, value)
            End Set
        End Property

    End Class
End Namespace
