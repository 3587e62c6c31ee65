Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factory
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Wraps an "ifcorderactions" row and adds the action identifier to the task fields inherited from
''' IfcTask.
''' </summary>
Public Class IfcOrderAction
    Inherits IfcTask

#Region "Constructors"
    ''' <summary>
    ''' For internal use.
    ''' </summary>
    ''' <param name="row">refernece to "ifcordered actions" table row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Alternative bare bones constructor with no bound table row.
    ''' </summary>
    ''' <param name="model">reference to the model</param>
    ''' <remarks>This method can be used to create a new empty instance.</remarks>
    Public Sub New(model As Model)
        ' Calls the parent's Boolean constructor, not one taking a Model, so the only table bound
        ' is the one looked up below.
        MyBase.New(True)
        Dim table As Table = model.Tables.Item("ifcorderactions")
        SetTable(table, False)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' actionid, IfcIdentifier
    ''' </summary>
    Public Property ActionID As String
        Get
            Return GetStringValue("actionid")
        End Get
        Set(value As String)
            SetStringValueIfChanged("actionid", value)
        End Set
    End Property

#End Region

End Class
End Namespace
