Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    ''' <summary>
    ''' Wraps an image texture row that points to its image by reference.
    ''' </summary>
    Public Class IfcImageTexture
        Inherits IfcSurfaceTexture
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            ' Passes the existing row straight to the base constructor; this wrapper keeps no
            ' state of its own beyond that row.
            MyBase.New(Row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Binds the new instance to the model's table found under key 476370, the table this
            ' wrapper's attribute key is read from and written to.
            SetTable(model.Tables.Item(476370), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES
        Public Property URLReference() As String
            Get
                ' Reads the URL through the shared string accessor with key 127246, the same key
                ' the setter writes.
                Return GetStringValue(127246)
            End Get
            Set(value As String)
                ' Writes with the same key 127246 as the getter, so a value set here is the one
                ' the getter reads back.
                SetStringValueIfChanged(127246, value)
            End Set
        End Property

        'ENTITY INVERSE ATTRIBUTES
    End Class


End Namespace
