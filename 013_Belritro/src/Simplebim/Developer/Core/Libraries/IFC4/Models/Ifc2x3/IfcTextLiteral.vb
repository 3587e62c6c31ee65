' Wraps an "Ifc2x3::IfcTextLiteral" row that holds a text string, a path string and a reference to
' a placement row. Placement is returned uncast, as the general Ifc2x3Base wrapper the factory
' builds, so its concrete type is whatever the factory produces for that row. The protected
' Boolean constructor lets IfcTextLiteralWithExtent run the same base chain when it binds to its
' own table.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTextLiteral
    Inherits IfcGeometricRepresentationItem


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As DataModel.Model)
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTextLiteral"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTextLiteral"/>
    Public Property Literal As String
        Get
            Return GetStringValue("Literal")
        End Get
        Set
            SetStringValueIfChanged("Literal", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTextLiteral"/>
    Public Property Placement As Ifc2x3Base
        Get
            Return Factory.getWrapper(GetReferencedRow("Placement"))
        End Get
        Set
            ' Value.Row is read before the call, so assigning Nothing throws a
            ' NullReferenceException at this line.
            SetReferencedRow("Placement", Value.Row)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTextLiteral"/>
    Public Property Path As String
        Get
            Return GetStringValue("Path")
        End Get
        Set
            SetStringValueIfChanged("Path", Value)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
