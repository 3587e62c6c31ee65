' Wraps one row of the IFC4 IfcTask table and layers task attributes over IfcProcess. Status, work
' method, milestone flag, priority and predefined type each map one-to-one onto a column of the
' row through a typed base helper. TaskTime is different: the row stores a link to another row,
' and the getter builds a typed wrapper for that row on each read. Construction binds either to an
' existing row or, through the model, to the IfcTask table after the base Boolean constructor has
' run.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTask
    Inherits IfcProcess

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
        Me.SetTable(model.Tables(Ifc4Schema.Ifc4_IfcTask), False)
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


    Public Property Status As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTask_Status)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTask_Status, value)
        End Set
    End Property

    Public Property WorkMethod As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTask_WorkMethod)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTask_WorkMethod, value)
        End Set
    End Property

    ''' <summary>
    ''' Nullable(Of Boolean) keeps three states, so a task whose milestone flag was never set reads
    ''' as Nothing, which is not the same as False.
    ''' </summary>
    Public Property IsMilestone As System.Nullable(Of Boolean)
        Get
            Return Me.GetBooleanValue(Ifc4Schema.IfcTask_IsMilestone)
        End Get
        Set(value As System.Nullable(Of Boolean))
            SetBooleanValueIfChanged(Ifc4Schema.IfcTask_IsMilestone, value)
        End Set
    End Property

    ''' <summary>
    ''' Priority travels as a nullable 32-bit integer, where Nothing means no stored value and zero
    ''' is an ordinary value.
    ''' </summary>
    Public Property Priority As System.Nullable(Of System.Int32)
        Get
            Return Me.GetIntegerValue(Ifc4Schema.IfcTask_Priority)
        End Get
        Set(value As System.Nullable(Of System.Int32))
            SetIntegerValueIfChanged(Ifc4Schema.IfcTask_Priority, value)
        End Set
    End Property

    Public Property TaskTime As Global.Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcTaskTime
        Get
            ' The getter fetches the referenced row, asks Factory for its wrapper and casts the
            ' result. If the wrapper returned is Nothing or is of another type, TryCast yields
            ' Nothing instead of throwing, so callers must check for Nothing.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow(Ifc4Schema.IfcTask_TaskTime)), Global.Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcTaskTime)
        End Get
        Set(value As Global.Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcTaskTime)
            ' Only the wrapper's row is stored, not the wrapper. A value of Nothing clears the
            ' reference.
            SetReferencedRow(Ifc4Schema.IfcTask_TaskTime, If(value Is Nothing, Nothing, value.Row))
        End Set
    End Property

    Public Property PredefinedType As System.String
        Get
            Return Me.GetStringValue(Ifc4Schema.IfcTask_PredefinedType)
        End Get
        Set(value As System.String)
            SetStringValueIfChanged(Ifc4Schema.IfcTask_PredefinedType, value)
        End Set
    End Property

#End Region

End Class
End Namespace
