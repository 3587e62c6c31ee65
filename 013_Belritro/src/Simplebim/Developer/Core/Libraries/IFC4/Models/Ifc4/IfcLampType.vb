Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Type-level lamp wrapper over the IfcLampType table; shared type attributes come from
    ''' IfcFlowTerminalType.
    ''' </summary>
    Public Class IfcLampType
        Inherits IfcFlowTerminalType

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLampType with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLampType table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLampType class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            MyBase.New(True)

            SetTable(model.Tables("IfcLampType"), False)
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
                ' PredefinedType is held as a string name, under the same column name used on
                ' IfcLamp occurrences.
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class

End Namespace
