Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Wrapper over one row of the IfcLaborResource table; attributes shared with other
    ''' construction resources come from IfcConstructionResource.
    ''' </summary>
    Public Class IfcLaborResource
        Inherits IfcConstructionResource

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLaborResource with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLaborResource table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLaborResource class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' The table is looked up by this exact name, so the string has to match the model's
            ' table name.
            SetTable(model.Tables("IfcLaborResource"), False)
        End Sub
#End Region

        ''' <summary>
        ''' Gets or sets the PredefinedType. Name of IfcLaborResourceTypeEnum [LOCKED].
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
