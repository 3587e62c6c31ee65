Option Strict Off
Option Explicit On


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' Entity <c>IfcApprovalRelationship</c>
''' </summary>
''' 
''' <remarks>
''' IfcApprovalRelationship (<see cref="Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcResourceLevelRelationship"/>)
''' IfcApprovalRelationship defines a dependency relationship between an approval and other related approvals. 
''' </remarks>
Public Class IfcApprovalRelationship
    Inherits IfcResourceLevelRelationship

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcApprovalRelationship"/>  from <see cref="DataCube.DataModel.Row"/>
    ''' </summary>
    ''' <param name="row">The row to construct the object from</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcApprovalRelationship"/> 
    ''' </summary>
    ''' <param name="model">The model to construct the object in</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(model As DataCube.DataModel.Model)
        ' Uses the base overload for new instances instead of the row one; the table is bound
        ' separately below.
        MyBase.New(True)

        ' The key must match the name under which the model keeps this entity's table.
        Dim table As DataCube.DataModel.Table = model.Tables("Ifc4IfcApprovalRelationship")
        SetTable(table, False)
    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Gets or sets the relating approval.
    ''' </summary>
    ''' <value> The relating approval. </value>
    Public Property RelatingApproval As IfcApproval
        Get
            ' A missing reference and a row that is not an IfcApproval both read as Nothing.
            Dim ifcCore = Me.Factory.GetWrapper(GetReferencedRow("RelatingApproval"))
            If ifcCore IsNot Nothing AndAlso TypeOf ifcCore Is IfcApproval Then
                Return CType(ifcCore, IfcApproval)
            End If
            Return Nothing
        End Get
        Set(value As IfcApproval)
            ' value must not be Nothing, because its Row is read before the reference is stored.
            SetReferencedRow("RelatingApproval", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets related approvals.
    ''' </summary>
    ''' <value> The related approvals. </value>
    Public Property RelatedApprovals As List(Of IfcApproval)
        Get
            ' A new list is built on every read. Edits to it reach the model only when it is
            ' assigned back.
            Dim result As List(Of IfcApproval) = New List(Of IfcApproval)
            Dim ifcCoreRows = Me.GetReferencedRowList("RelatedApprovals")
            If ifcCoreRows IsNot Nothing AndAlso ifcCoreRows.Count > 0 Then
                Dim ifcCore As Ifc4Base
                For Each row As DataCube.DataModel.Row In ifcCoreRows
                    ifcCore = Me.Factory.GetWrapper(row)
                    ' Rows of other types are dropped, so Count can be lower than the stored row
                    ' count.
                    If ifcCore IsNot Nothing AndAlso TypeOf ifcCore Is IfcApproval Then
                        result.Add(CType(ifcCore, IfcApproval))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcApproval))
            ' Rows are collected first, so a Nothing list or item throws before the stored list
            ' changes.
            Dim rows = New List(Of DataCube.DataModel.Row)
            For Each item In value
                rows.Add(item.Row)
            Next
            SetReferencedRowList("RelatedApprovals", rows)
        End Set
    End Property

#End Region

End Class
End Namespace
