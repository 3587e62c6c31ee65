' Wraps one row of the IFC4 IfcTableRow table in the data cube model and exposes its IsHeading
' attribute as a typed property. An instance either adopts an existing row through the first
' constructor or is bound by the second to the model's IfcTableRow table. The property then reads
' and writes that row through Ifc4Base helpers, keyed by a schema column constant.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTableRow
    Inherits Ifc4Base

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
        'Class initialization code
        Me.SetTable(model.Tables(Ifc4Schema.Ifc4_IfcTableRow), False)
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


    Public Property IsHeading As System.Nullable(Of Boolean)
        Get
            ' The Nullable return type lets an unset heading flag come back as Nothing rather than
            ' False.
            Return Me.GetBooleanValue(Ifc4Schema.IfcTableRow_IsHeading)
        End Get
        Set(value As System.Nullable(Of Boolean))
            SetBooleanValueIfChanged(Ifc4Schema.IfcTableRow_IsHeading, value)
        End Set
    End Property

#End Region

End Class
End Namespace
