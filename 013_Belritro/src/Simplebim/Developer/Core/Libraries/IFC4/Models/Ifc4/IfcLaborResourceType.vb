Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Type-level counterpart of IfcLaborResource, stored in the IfcLaborResourceType table with
    ''' its own PredefinedType column.
    ''' </summary>
    Public Class IfcLaborResourceType
        Inherits IfcConstructionResourceType

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLaborResourceType with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLaborResourceType table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLaborResourceType class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            ' The base is built without a row; SetTable below then attaches the new instance to
            ' the named table.
            MyBase.New(True)

            SetTable(model.Tables("IfcLaborResourceType"), False)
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
