' Wraps a subcontract resource row that has a referenced subcontractor and a job description
' string.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcSubContractResource
    Inherits IfcConstructionResource

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc2x3Tables.SubContractResource)
        Me.SetTable(table, False)
    End Sub

    Public Property SubContractor() As Ifc2x3Base
        Get
            ' The subcontractor comes back as a general Ifc2x3Base wrapper with no type check, so
            ' callers must cast it to the type they expect.
            Return Factory.GetWrapper(Me.GetReferencedRow("SubContractor"))
        End Get
        Set(ByVal value As Ifc2x3Base)
            ' value must not be Nothing, because its Row is read directly.
            Me.SetReferencedRow("SubContractor", value.Row)
        End Set
    End Property
    Public Property JobDescription() As String
        Get
            Return Me.GetStringValue("JobDescription")
        End Get
        Set(ByVal value As String)
            Me.SetStringValueIfChanged("JobDescription", value)
        End Set
    End Property
End Class
End Namespace
