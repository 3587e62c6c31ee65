Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Lamp occurrence, a flow terminal stored in the IfcLamp table; its type-level data lives in
    ''' IfcLampType.
    ''' </summary>
    Public Class IfcLamp
        Inherits IfcFlowTerminal

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLamp with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLamp table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLamp class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Table lookup is by name, so the string must match the model's table name exactly.
            SetTable(model.Tables("IfcLamp"), False)
        End Sub
#End Region

        ''' <summary>
        ''' Gets or sets the PredefinedType. Lamp type [LOCKED].
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class

End Namespace
