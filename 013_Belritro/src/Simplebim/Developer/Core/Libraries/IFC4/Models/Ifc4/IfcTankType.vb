' Wraps one row of the IFC4 IfcTankType table and adds a PredefinedType string on top of
' IfcFlowStorageDeviceType. Construction either adopts an existing row, or runs the base Boolean
' constructor and then binds to the model's IfcTankType table. The property reads and writes one
' column of that row through the typed base helpers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTankType
    Inherits IfcFlowStorageDeviceType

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
        Me.SetTable(model.Tables(Ifc4Schema.Ifc4_IfcTankType), False)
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


    ''' <summary>
    ''' Because the property is a plain string at this level, any text reaches the row unvalidated
    ''' by this class, including Nothing.
    ''' </summary>
    Public Property PredefinedType As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTankType_PredefinedType)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTankType_PredefinedType, value)
        End Set
    End Property

#End Region

End Class
End Namespace
