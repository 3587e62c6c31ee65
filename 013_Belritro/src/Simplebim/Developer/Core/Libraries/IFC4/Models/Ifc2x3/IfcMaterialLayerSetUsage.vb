Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Specification of the usage of a composite multi-layer material in a particular 
    ''' direction. Expected to be handled as usage for elements extruded along a directrix.
    ''' </summary>
    ''' <remarks>
    ''' The material composition is referenced by LayerSetDirection and DirectionSense. 
    ''' </remarks>
    ''' <sincever>1.3</sincever>
    Public Class IfcMaterialLayerSetUsage
        Inherits Ifc2x3Base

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
            ' Binds to the IfcMaterialLayerSetUsage table instead of an existing row.
            Dim tbl = model.Tables(Ifc2x3TableNames.IfcMaterialLayerSetUsage)
            SetTable(tbl, False)
        End Sub

        ''' <summary>
        ''' Layer set to which this usage definition applies.
        ''' </summary>
        Public Property ForLayerSet As IfcMaterialLayerSet
            Get
                ' Nothing when unset or when the referenced row is not an IfcMaterialLayerSet.
                Dim obj = Factory.GetWrapper(GetReferencedRow(Ifc2x3AttributeNames.ForLayerSet))
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcMaterialLayerSet Then
                    Return DirectCast(obj, IfcMaterialLayerSet)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcMaterialLayerSet)
                ' The value must not be Nothing, since value.Row would throw.
                SetReferencedRow(Ifc2x3AttributeNames.ForLayerSet, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Stored as a plain string; this wrapper does not check that the text names a valid
        ''' direction, so any string, Nothing included, is passed to the setter.
        ''' </summary>
        Public Property LayerSetDirection As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.LayerSetDirection)
            End Get
            Set(value As String)
                SetStringValueIfChanged(Ifc2x3AttributeNames.LayerSetDirection, value)
            End Set
        End Property

        ''' <summary>
        ''' Direction of LayerSetDirection. 
        ''' </summary>
        ''' <remarks>
        ''' Sense is POSITIVE if material layers are stacked in the direction of the layer set direction. 
        ''' Sense is NEGATIVE if opposite.
        ''' </remarks>
        Public Property DirectionSense As String
            Get
                ' The remarks give POSITIVE or NEGATIVE as the values; nothing here enforces that,
                ' so callers compare the string themselves.
                Return GetStringValue(Ifc2x3AttributeNames.DirectionSense)
            End Get
            Set(value As String)
                SetStringValueIfChanged(Ifc2x3AttributeNames.DirectionSense, value)
            End Set
        End Property

    End Class
End Namespace
