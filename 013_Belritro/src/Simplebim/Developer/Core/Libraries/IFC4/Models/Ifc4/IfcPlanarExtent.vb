' Wraps IfcPlanarExtent, which can be created directly and also serves as the base of
' IfcPlanarBox. It holds two length measures as Double? values, each on its own ModelSchema
' column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPlanarExtent
    ''' 
    '''     IfcPlanarExtent
    '''     SUPERTYPE OF (IfcPlanarBox)
    '''     SUBTYPE OF (IfcGeometricRepresentationItem);
    '''     SizeInX : IfcLengthMeasure;
    '''     SizeInY : IfcLengthMeasure;
    ''' 
    ''' </summary>
    Public Class IfcPlanarExtent
        Inherits IfcGeometricRepresentationItem

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Meant only for subclasses. IfcPlanarBox calls it so that its own Model constructor does
        ''' not also bind to the IfcPlanarExtent table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Sub New(model As Model)
            ' Runs the protected Boolean overload above, then binds this wrapper to the
            ' IfcPlanarExtent table.
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPlanarExtent)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Attribute SizeInX : IfcLengthMeasure
        ''' </summary>
        Public Property SizeInX() As Double?
            get
                ' Read through GetMeasureValue rather than a plain number getter, matching the
                ' IfcLengthMeasure type. SizeInY works the same way with its own key.
                Return GetMeasureValue(ModelSchema.IfcPlanarExtentSizeInX)
            end get
            set(value As Double?)
                SetMeasureValueIfChanged(ModelSchema.IfcPlanarExtentSizeInX, value)
            end set
        End Property
        ''' <summary>
        ''' Attribute SizeInY : IfcLengthMeasure
        ''' </summary>
        Public Property SizeInY() As Double?
            get
                Return GetMeasureValue(ModelSchema.IfcPlanarExtentSizeInY)
            end get
            set(value As Double?)
                SetMeasureValueIfChanged(ModelSchema.IfcPlanarExtentSizeInY, value)
            end set
        End Property


    End Class
End Namespace
