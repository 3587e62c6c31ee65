' Wrapper for a classification record. It reads and writes Source, Edition and Name as strings,
' and reads and writes EditionDate as a reference to an IfcCalendarDate row.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcClassification
    Inherits Ifc2x3Base

    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        ' Unlike the geometry wrappers, this calls the parameterless base constructor before
        ' binding the table.
        MyBase.New()
        Dim tbl = model.Tables("IfcClassification")
        Me.SetTable(tbl, False)
    End Sub

    Public Property Source() As String
        Get
            Return Me.GetStringValue("Source")
        End Get
        Set(ByVal Value As String)
            Me.SetStringValueIfChanged("Source", Value)
        End Set
    End Property

    Public Property Edition() As String
        Get
            Return Me.GetStringValue("Edition")
        End Get
        Set(ByVal Value As String)
            Me.SetStringValueIfChanged("Edition", Value)
        End Set
    End Property

    Public Property EditionDate() As IfcCalendarDate
        Get
            ' TryCast gives Nothing if the referenced row does not wrap as an IfcCalendarDate.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("EditionDate")), IfcCalendarDate)
        End Get
        Set(ByVal Value As IfcCalendarDate)
            ' Value.Row is read directly, so Nothing cannot be assigned here.
            Me.SetReferencedRow("EditionDate", Value.Row)
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.GetStringValue("Name")
        End Get
        Set(ByVal Value As String)
            Me.SetStringValueIfChanged("Name", Value)
        End Set
    End Property

End Class
End Namespace
