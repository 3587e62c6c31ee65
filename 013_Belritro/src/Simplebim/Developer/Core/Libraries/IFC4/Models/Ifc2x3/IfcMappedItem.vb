Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Pairs a shared source with a target transformation; both are stored as references to other
    ''' rows.
    ''' </summary>
    Public Class IfcMappedItem
        Inherits IfcRepresentationItem

        ''' <summary>
        ''' Creates a wrapper object using a row returned by the Core.DataCube package.
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates a new, unregistered instance. Use Registry.Add() after
        ''' setting the properties to add this instance to the DataModel.
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' Starts table-less and then attaches the IfcMappedItem table, since there is no row
            ' to pass to the row constructor.
            MyBase.New(True)
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcMappedItem)
            SetTable(tbl, False)
        End Sub

        ''' <summary>
        ''' The type of representation in which the item is shared.
        ''' </summary>
        Public Property MappingSource As IfcRepresentationMap
            Get
                ' Nothing when the reference is unset or wraps a type other than
                ' IfcRepresentationMap.
                Dim obj = Factory.GetWrapper(GetReferencedRow(Ifc2x3AttributeNames.MappingSource))
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcRepresentationMap Then
                    Return DirectCast(obj, IfcRepresentationMap)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcRepresentationMap)
                ' Passing Nothing throws at value.Row; this setter cannot clear the source.
                SetReferencedRow(Ifc2x3AttributeNames.MappingSource, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' The target coordinate transformation of the mapped item.
        ''' </summary>
        Public Property MappingTarget As IfcCartesianTransformationOperator
            Get
                Dim obj = Factory.GetWrapper(GetReferencedRow(Ifc2x3AttributeNames.MappingTarget))
                ' Any subtype of IfcCartesianTransformationOperator passes the TypeOf check, so
                ' the result may be a derived operator.
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcCartesianTransformationOperator Then
                    Return DirectCast(obj, IfcCartesianTransformationOperator)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcCartesianTransformationOperator)
                ' Same rule as MappingSource: the value must not be Nothing.
                SetReferencedRow(Ifc2x3AttributeNames.MappingTarget, value.Row)
            End Set
        End Property
    End Class
End Namespace
