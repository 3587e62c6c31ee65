' Wraps one row of the IFC4 IfcTaskTimeRecurring table. It extends IfcTaskTime with a reference to
' a recurrence pattern, and inherits all of the scheduling columns. Construction through the model
' reuses IfcTaskTime's protected Boolean constructor and then binds to this class's own table. The
' Recurrence property stores a link to another row and rebuilds a typed wrapper for it on each
' read.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTaskTimeRecurring
    Inherits IfcTaskTime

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
        ' This call resolves to IfcTaskTime's protected Boolean constructor. SetTable then binds
        ' the instance to the IfcTaskTimeRecurring table rather than to IfcTaskTime's.
        MyBase.New(True)
        'Class initialization code
        Me.SetTable(model.Tables(Ifc4Schema.Ifc4_IfcTaskTimeRecurring), False)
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


    Public Property Recurrence As Global.Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcRecurrencePattern
        Get
            ' If Factory returns Nothing or a wrapper that is not an IfcRecurrencePattern, TryCast
            ' yields Nothing.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow(Ifc4Schema.IfcTaskTimeRecurring_Recurrence)), Global.Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcRecurrencePattern)
        End Get
        Set(value As Global.Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcRecurrencePattern)
            ' Only the pattern's row is stored, not the wrapper object itself.
            SetReferencedRow(Ifc4Schema.IfcTaskTimeRecurring_Recurrence, value.Row)
        End Set
    End Property

#End Region

End Class
End Namespace
