' Gives typed access to rows of the "Ifc2x3::IfcTask" table, adding task attributes on top of
' IfcProcess. Each property maps to one column key and goes through the base class's typed Get and
' Set helpers, so strings, a nullable Boolean and a nullable Integer are read and written directly
' on the wrapped row. The protected Boolean constructor only forwards to the base, so derived
' types can reach the same base constructor chain that the Model constructor uses.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTask
    Inherits IfcProcess


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' A subclass that calls MyBase.New(True) resolves to this overload, since neither Row nor
    ''' Model accepts a Boolean.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As DataModel.Model)
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTask"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTask"/>
    Public Property TaskId As String
        Get
            ' The stored key is "Attr1291768", not the property name, so searching for "TaskId"
            ' does not show which column holds this value.
            Return GetStringValue("Attr1291768")
        End Get
        Set
            SetStringValueIfChanged("Attr1291768", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTask"/>
    Public Property Status As String
        Get
            Return GetStringValue("Status")
        End Get
        Set
            SetStringValueIfChanged("Status", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTask"/>
    Public Property WorkMethod As String
        Get
            Return GetStringValue("WorkMethod")
        End Get
        Set
            SetStringValueIfChanged("WorkMethod", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTask"/>
    Public Property IsMilestone As Boolean?
        Get
            Return GetBooleanValue("IsMilestone")
        End Get
        Set
            SetBooleanValueIfChanged("IsMilestone", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTask"/>
    Public Property Priority As Integer?
        Get
            Return GetIntegerValue("Priority")
        End Get
        Set
            SetIntegerValueIfChanged("Priority", Value)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
