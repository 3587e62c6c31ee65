' Wraps rows of three constraint-relationship tables in a DataCube model as typed objects whose
' properties read and write the row's attributes. Each class is built either around an existing
' Row or from a Model, in which case it binds to that model's table for the entity. Plain text
' attributes go through the inherited string accessors. References are stored as rows and turned
' back into wrappers through Factory.GetWrapper on each read, so these classes cache nothing.
' Reference setters store only the Row of each supplied wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ''' <summary>
    ''' Relates one constraint to a list of others and keeps a LogicalAggregator string alongside
    ''' them.
    ''' </summary>
    Public Class IfcConstraintAggregationRelationship
        Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Binds the wrapper to the model table found under this entity's schema name, rather than
        ''' to a given row.
        ''' </summary>
        Public Sub New(model As Model)
            Dim table = model.Tables(SchemaNames.IfcConstraintAggregationRelationship)
            SetTable(table, False)
        End Sub

        Public Property Name As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.Name)
            End Get
            Set
                SetStringValueIfChanged(Ifc2x3AttributeNames.Name, value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.Description)
            End Get
            Set
                SetStringValueIfChanged(
                    Ifc2x3AttributeNames.Description, value)
            End Set
        End Property

        Public Property RelatingConstraint As IfcConstraint
            Get
                Dim result As IfcConstraint
                ' Resolves the stored reference row to its wrapper; if the factory gives Nothing
                ' or a wrapper of another type, the getter returns Nothing instead of failing the
                ' cast.
                Dim wrapper As Ifc2x3Base = Factory.GetWrapper(
                    GetReferencedRow(Ifc2x3AttributeNames.RelatingConstraint))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcConstraint Then
                    result = CType(wrapper, IfcConstraint)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set
                ' Only the Row of the assigned constraint is stored; assigning Nothing fails
                ' because value.Row is read first.
                SetReferencedRow(Ifc2x3AttributeNames.RelatingConstraint, value.Row)
            End Set
        End Property

        Public Property RelatedConstraints As List(Of IfcConstraint)
            Get
                ' A new list is built on each read, so adding to or removing from the returned
                ' list does not change the model; assign a whole list to store changes.
                Dim result As New List(Of IfcConstraint)
                Dim rows As List(Of Row) = GetReferencedRowList(
                    Ifc2x3AttributeNames.RelatedConstraints)
                Dim wrapper As Ifc2x3Base
                ' A missing or empty reference list gives an empty result, not Nothing.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each currentRow In rows
                        wrapper = Factory.GetWrapper(currentRow)
                        ' Rows whose wrapper is not an IfcConstraint are skipped without notice.
                        ' The result can therefore be shorter than the stored list: three stored
                        ' rows, one of another type, yield two items.
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcConstraint Then
                            result.Add(CType(wrapper, IfcConstraint))
                        End If
                    Next
                End If
                Return result
            End Get
            Set
                ' Hands the rows of the given wrappers to SetReferencedRowList in their given
                ' order; a Nothing list or element fails inside this loop.
                Dim rowList = New List(Of Row)
                For Each ifcObject In value
                    rowList.Add(ifcObject.Row)
                Next
                SetReferencedRowList(
                    Ifc2x3AttributeNames.RelatedConstraints, rowList)
            End Set
        End Property

        ''' <summary>
        ''' Kept as plain text; no check on its value is made here.
        ''' </summary>
        Public Property LogicalAggregator As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.LogicalAggregator)
            End Get
            Set
                SetStringValueIfChanged(
                    Ifc2x3AttributeNames.LogicalAggregator, value)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Links one constraint to a list of classification objects of any Ifc2x3Base type.
    ''' </summary>
    Public Class IfcConstraintClassificationRelationship
        Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            Dim table = model.Tables(SchemaNames.IfcConstraintClassificationRelationship)
            SetTable(table, False)
        End Sub

        Public Property ClassifiedConstraint As IfcConstraint
            Get
                ' Same resolution as the relating-constraint getters: a missing or non-constraint
                ' wrapper gives Nothing.
                Dim result As IfcConstraint
                Dim wrapper As Ifc2x3Base = Factory.GetWrapper(
                    GetReferencedRow(Ifc2x3AttributeNames.ClassifiedConstraint))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcConstraint Then
                    result = CType(wrapper, IfcConstraint)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set
                SetReferencedRow(
                    Ifc2x3AttributeNames.ClassifiedConstraint, value.Row)
            End Set
        End Property

        Public Property RelatedClassifications As List(Of Ifc2x3Base)
            Get
                Dim result As New List(Of Ifc2x3Base)
                Dim rows As List(Of Row) = GetReferencedRowList(
                    Ifc2x3AttributeNames.RelatedClassifications)
                Dim wrapper As Ifc2x3Base
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each currentRow In rows
                        wrapper = Factory.GetWrapper(currentRow)
                        ' Since wrapper is already typed Ifc2x3Base, this test only excludes
                        ' Nothing, so every row the factory can wrap is returned.
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is Ifc2x3Base Then
                            result.Add(wrapper)
                        End If
                    Next
                End If
                Return result
            End Get
            Set
                Dim rowList = New List(Of Row)
                For Each ifcObject In value
                    rowList.Add(ifcObject.Row)
                Next
                SetReferencedRowList(
                    Ifc2x3AttributeNames.RelatedClassifications, rowList)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Has the same Name, Description and constraint references as
    ''' IfcConstraintAggregationRelationship and is bound to its own table, but has no
    ''' LogicalAggregator.
    ''' </summary>
    Public Class IfcConstraintRelationship
        Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            Dim table = model.Tables(SchemaNames.IfcConstraintRelationship)
            SetTable(table, False)
        End Sub

        Public Property Name As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.Name)
            End Get
            Set
                SetStringValueIfChanged(Ifc2x3AttributeNames.Name, value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.Description)
            End Get
            Set
                SetStringValueIfChanged(
                    Ifc2x3AttributeNames.Description, value)
            End Set
        End Property

        Public Property RelatingConstraint As IfcConstraint
            Get
                Dim result As IfcConstraint
                Dim wrapper As Ifc2x3Base = Factory.GetWrapper(
                    GetReferencedRow(Ifc2x3AttributeNames.RelatingConstraint))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcConstraint Then
                    result = CType(wrapper, IfcConstraint)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set
                SetReferencedRow(Ifc2x3AttributeNames.RelatingConstraint, value.Row)
            End Set
        End Property

        Public Property RelatedConstraints As List(Of IfcConstraint)
            Get
                Dim result As New List(Of IfcConstraint)
                Dim rows As List(Of Row) = GetReferencedRowList(
                    Ifc2x3AttributeNames.RelatedConstraints)
                Dim wrapper As Ifc2x3Base
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each currentRow In rows
                        wrapper = Factory.GetWrapper(currentRow)
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcConstraint Then
                            result.Add(CType(wrapper, IfcConstraint))
                        End If
                    Next
                End If
                Return result
            End Get
            Set
                Dim rowList = New List(Of Row)
                For Each ifcObject In value
                    rowList.Add(ifcObject.Row)
                Next
                SetReferencedRowList(
                    Ifc2x3AttributeNames.RelatedConstraints, rowList)
            End Set
        End Property

    End Class

End Namespace
