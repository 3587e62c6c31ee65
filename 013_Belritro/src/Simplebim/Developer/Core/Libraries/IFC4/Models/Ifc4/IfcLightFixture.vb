Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Light fixture occurrence in the IfcLightFixture table; its type-level data belongs to
    ''' IfcLightFixtureType.
    ''' </summary>
    Public Class IfcLightFixture
        Inherits IfcFlowTerminal

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLightFixture with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLightFixture table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLightFixture class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            ' The Boolean base overload is used because no row exists yet; SetTable below attaches
            ' the table.
            MyBase.New(True)

            SetTable(model.Tables("IfcLightFixture"), False)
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
