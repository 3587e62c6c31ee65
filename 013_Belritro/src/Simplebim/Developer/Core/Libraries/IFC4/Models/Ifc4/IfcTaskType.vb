' Wraps one row of the IFC4 IfcTaskType table and adds a predefined type and a work method to
' IfcTypeProcess. Construction either adopts an existing row, or runs the base Boolean constructor
' and then binds to the model's IfcTaskType table. Both properties read and write single string
' columns of that row through the typed base helpers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTaskType
    Inherits IfcTypeProcess

#Region "Constructors"
    ''' <summary>
    ''' Creation inside a model
    ''' </summary>
    ''' <param name="row"></param>

    Public Sub New(row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Creation inside a model, convenience.
    ''' </summary>
    ''' <param name="model"></param>
    Public Sub New(model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        'Class initialization code
        Me.SetTable(model.Tables(Ifc4Schema.Ifc4_IfcTaskType), False)
    End Sub

#End Region

#Region "Class specific code"

#End Region

#Region "Supertype attributes implementation"

#Region "Supertype inverse reference accessors"
#End Region

#Region "Local inverse reference accessors"
#End Region

#End Region

#Region "Class properties"


    Public Property PredefinedType As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskType_PredefinedType)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskType_PredefinedType, value)
        End Set
    End Property

    ''' <summary>
    ''' This WorkMethod uses the type's own column key, which is distinct from IfcTask_WorkMethod. A
    ''' task and its type therefore each keep a separate value, and nothing here copies one to the
    ''' other.
    ''' </summary>
    Public Property WorkMethod As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTaskType_WorkMethod)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTaskType_WorkMethod, value)
        End Set
    End Property

#End Region

End Class
End Namespace
