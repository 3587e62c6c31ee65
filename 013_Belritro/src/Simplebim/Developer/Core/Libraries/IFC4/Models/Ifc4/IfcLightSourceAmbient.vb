Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Ambient light adds no attributes of its own; name, colour and intensities all come from
    ''' IfcLightSource.
    ''' </summary>
    Public Class IfcLightSourceAmbient
        Inherits IfcLightSource

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLightSourceAmbient with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLightSourceAmbient table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLightSourceAmbient class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' This is the only place an instance gets a table, since IfcLightSource passes the
            ' flag on without binding one.
            SetTable(model.Tables("IfcLightSourceAmbient"), False)
        End Sub
#End Region

    End Class

End Namespace
