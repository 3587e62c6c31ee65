' Wraps an IfcPropertyTableValue row, exposing two string columns through the string accessors and
' two unit references that resolve the referenced row to a wrapper through Factory.GetWrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcPropertyTableValue
    Inherits IfcSimpleProperty

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        ' The table name must match the model's key exactly, as in the other wrappers' model
        ' constructors.
        Dim table As Table = model.Tables("IfcPropertyTableValue")
        SetTable(table, False)
    End Sub
#Region "Expression"

    Public Property Expression() As String
        Get
            Return GetStringValue("Expression")
        End Get
        Set
            SetStringValueIfChanged("Expression", value)
        End Set
    End Property

#End Region

#Region "DefiningUnit"

    Public Property DefiningUnit() As Ifc4Base
        Get
            Return Factory.GetWrapper(GetReferencedRow("DefiningUnit"))
        End Get
        Set
            ' value must not be Nothing, because its Row is read directly; DefinedUnit below has
            ' the same rule.
            SetReferencedRow("DefiningUnit", value.Row)
        End Set
    End Property

#End Region

#Region "DefinedUnit"

    Public Property DefinedUnit() As Ifc4Base
        Get
            Return Factory.GetWrapper(GetReferencedRow("DefinedUnit"))
        End Get
        Set
            SetReferencedRow("DefinedUnit", value.Row)
        End Set
    End Property

#End Region

#Region "CurveInterpolation"

    Public Property CurveInterpolation() As String
        Get
            Return GetStringValue("CurveInterpolation")
        End Get
        Set
            SetStringValueIfChanged("CurveInterpolation", value)
        End Set
    End Property

#End Region

End Class

End Namespace
