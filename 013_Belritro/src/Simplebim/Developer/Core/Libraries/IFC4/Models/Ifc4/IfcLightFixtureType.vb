Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Type-level wrapper over IfcLightFixtureType rows; attributes shared by flow terminal types
    ''' come from IfcFlowTerminalType.
    ''' </summary>
    Public Class IfcLightFixtureType
        Inherits IfcFlowTerminalType

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLightFixtureType with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLightFixtureType table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLightFixtureType class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Lookup is by table name, so renaming the class does not rename the table; the string
            ' must match the model.
            SetTable(model.Tables("IfcLightFixtureType"), False)
        End Sub
#End Region

        ''' <summary>
        ''' Gets or sets the PredefinedType. Light fixture type [LOCKED].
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
