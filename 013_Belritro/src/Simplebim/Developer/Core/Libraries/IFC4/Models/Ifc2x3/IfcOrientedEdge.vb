Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Factory
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' An edge used with a direction. It points to another edge and carries an orientation flag.
''' Because it inherits IfcEdge, the referenced edge may itself be an oriented edge.
''' </summary>
Public Class IfcOrientedEdge
    Inherits IfcEdge

#Region "Constructors"
    ''' <summary>
    ''' For internal use.
    ''' </summary>
    ''' <param name="row">refernece to "ifcorientededges" table row</param>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Alternative bare bones constructor with no bound table row.
    ''' </summary>
    ''' <param name="model">reference to the model</param>
    ''' <remarks>This method can be used to create a new empty instance.</remarks>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item("ifcorientededges")
        SetTable(table, False)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' edgeelement, IfcEdge
    ''' </summary>
    Public Property EdgeElement As IfcEdge
        Get
            Dim result As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("edgeelement"))
            ' Any IfcEdge subclass passes this check, IfcOrientedEdge included.
            If Not result Is Nothing AndAlso TypeOf result Is IfcEdge Then
                Return CType(result, IfcEdge)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcEdge)
            ' value must not be Nothing, since its Row is read.
            SetReferencedRow("edgeelement", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' orientation, IfcBoolean
    ''' </summary>
    Public Property Orientation As Nullable(Of Boolean)
        Get
            ' Nothing means no orientation is stored, which is distinct from False.
            Return GetBooleanValue("orientation")
        End Get
        Set(value As Nullable(Of Boolean))
            SetBooleanValueIfChanged("orientation", value)
        End Set
    End Property

#End Region

End Class
End Namespace
