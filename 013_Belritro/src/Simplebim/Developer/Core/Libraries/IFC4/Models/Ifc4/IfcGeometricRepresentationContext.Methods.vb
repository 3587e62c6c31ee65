Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcGeometricRepresentationContext
    Inherits IfcRepresentationContext

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Used by IfcGeometricRepresentationSubContext, whose model constructor binds its own table
    ''' after this runs.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_GEOMETRICREPRESENTATIONCONTEXT_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

#Region "Properties"
        '''<summary>
''' Ordinal redundant dimension. Shall be given, if no WorldCoordinateSystem is asserted for this context.
'''</summary>
Public Property CoordinateSpaceDimension As Integer?
    Get
        Return GetIntegerValue(IFC_GEOMETRICREPRESENTATIONCONTEXT_COORDINATESPACEDIMENSION)
    End Get
    Set(value As Integer?)
        SetIntegerValueIfChanged(IFC_GEOMETRICREPRESENTATIONCONTEXT_COORDINATESPACEDIMENSION, value)
    End Set
End Property

        '''<summary>
''' Measured value that defines the precision used to create the geometric representation.
'''</summary>
Public Property Precision As Double?
    Get
        Return GetDoubleValue(IFC_GEOMETRICREPRESENTATIONCONTEXT_PRECISION)
    End Get
    Set(value As Double?)
        SetDoubleValueIfChanged(IFC_GEOMETRICREPRESENTATIONCONTEXT_PRECISION, value)
    End Set
End Property

Public Property WorldCoordinateSystem As Ifc4Base
    Get
        ' Unlike TrueNorth, there is no type check here. Whatever wrapper the factory returns for
        ' the row comes back unchanged.
        Return Factory.GetWrapper(GetReferencedRow(IFC_GEOMETRICREPRESENTATIONCONTEXT_WORLDCOORDINATESYSTEM))
    End Get
    Set(value As Ifc4Base)
        ' value must not be Nothing, because its Row is read without a check.
        SetReferencedRow(IFC_GEOMETRICREPRESENTATIONCONTEXT_WORLDCOORDINATESYSTEM, value.Row)
    End Set
End Property

        '''<summary>
''' Direction for specifying the clockwise rotation about the Z-axis of the grid. The default is direction (0.0,1.0,0.0) which is parallel to the Y-axis of the global coordinate system (i.e. grid north is up for plan views in AutoCAD). 
'''</summary>
Public Property TrueNorth As IfcDirection
    Get
        Dim tn = Factory.GetWrapper(GetReferencedRow(IFC_GEOMETRICREPRESENTATIONCONTEXT_TRUENORTH))
        ' A reference to a row that does not wrap as IfcDirection yields Nothing instead of a cast
        ' error.
        If tn IsNot Nothing AndAlso TypeOf tn Is IfcDirection Then 
            Return DirectCast(tn, IfcDirection)
        Else
            Return Nothing
        End If
        
    End Get
    Set(value As IfcDirection)
        ' value must not be Nothing, because its Row is read directly.
        SetReferencedRow(IFC_GEOMETRICREPRESENTATIONCONTEXT_TRUENORTH, value.Row)
    End Set
End Property
#End Region

End Class
End Namespace
