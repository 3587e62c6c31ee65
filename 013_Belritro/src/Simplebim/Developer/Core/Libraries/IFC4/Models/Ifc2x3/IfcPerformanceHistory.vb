Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factory
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Wraps an "ifcperformancehistory" row and adds a life cycle phase label to the IfcControl fields.
''' </summary>
Public Class IfcPerformanceHistory
    Inherits IfcControl

#Region "Constructors"
    ''' <summary>
    ''' For internal use.
    ''' </summary>
    ''' <param name="row">refernece to "ifcperformancehistory" table row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Alternative bare bones constructor with no bound table row.
    ''' </summary>
    ''' <param name="model">reference to the model</param>
    ''' <remarks>This method can be used to create a new empty instance.</remarks>
    Public Sub New(model As Model)
        ' Uses the parent's Boolean overload, then binds this class's own table by name.
        MyBase.New(True)
        Dim table As Table = model.Tables.Item("ifcperformancehistory")
        SetTable(table, False)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' lifecyclephase, IfcLabel
    ''' </summary>
    Public Property LifeCyclePhase As String
        Get
            Return GetStringValue("lifecyclephase")
        End Get
        Set(value As String)
            SetStringValueIfChanged("lifecyclephase", value)
        End Set
    End Property

#End Region

End Class
End Namespace
