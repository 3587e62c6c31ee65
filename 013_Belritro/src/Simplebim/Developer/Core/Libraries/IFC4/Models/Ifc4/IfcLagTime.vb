Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Lag between scheduled tasks, stored on an IfcLagTime row; other timing attributes come from
    ''' IfcSchedulingTime.
    ''' </summary>
    Public Class IfcLagTime
        Inherits IfcSchedulingTime

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLagTime with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLagTime table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLagTime class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcLagTime"), False)
        End Sub
#End Region

        ''' <summary>
        ''' Gets or sets the DurationType. Type of time measure that specifies the units in which the lag is given by the DataOrigin [LOCKED].
        ''' </summary>
        Public Property DurationType() As String
            Get
                Return GetStringValue("DurationType")
            End Get
            Set(value As String)
                ' DurationType is stored as a string name, not a typed enumeration, so callers
                ' must pass a value the schema allows.
                SetStringValueIfChanged("DurationType", value)
            End Set
        End Property

    End Class

End Namespace
