Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports HiddenStrings.Ifc4Texts

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' This class has no model constructor, so a new row can only come from a concrete subclass, and
''' that subclass chooses the table.
''' </summary>
Public MustInherit Class IfcCartesianTransformationOperator
 Inherits IfcGeometricRepresentationItem

   Protected Sub New(ByVal row As Row)
      MyBase.New(row)
      'do not add initialization code here, use New() instead
   End Sub

   ''' <summary>
    ''' Constructor for initialization purposes with specified table and columns. Attention: do not use to add relationship to the database.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy) 
    End Sub

    '' <summary>
    '' Gets or sets the IfcCartesianTransformationOperator attribute "Axis1".
    '' </summary>
    Public Property Axis1() As IfcDirection
        Get 
            ' TryCast gives Nothing when no row is referenced or the wrapper is not an
            ' IfcDirection, so callers must check the result.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(GetString(3970))), IfcDirection)
        End Get
        Set
            ' The value must not be Nothing, because its Row is read before the call.
            SetReferencedRow(GetString(3970), value.Row)
        End Set
    End Property

    '' <summary>
    '' Gets or sets the IfcCartesianTransformationOperator attribute "Axis2".
    '' </summary>
    Public Property Axis2() As IfcDirection
        Get 
            Return TryCast(Factory.GetWrapper(GetReferencedRow(GetString(4064))), IfcDirection)
        End Get
        Set
            SetReferencedRow(GetString(4064), value.Row)
        End Set
    End Property

    '' <summary>
    '' Gets or sets the IfcCartesianTransformationOperator attribute "LocalOrigin".
    '' </summary>
    Public Property LocalOrigin() As IfcCartesianPoint
        Get 
            ' The same Nothing result applies here when the reference is unset or is not an
            ' IfcCartesianPoint.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(GetString(50124))), IfcCartesianPoint)
        End Get
        Set
            SetReferencedRow(GetString(50124), value.Row)
        End Set
    End Property

    '' <summary>
    '' Gets or sets the IfcCartesianTransformationOperator attribute "Scale".
    '' </summary>
    Public Property Scale() As Double?
        Get 
            Return GetDoubleValue(GetString(108002))
        End Get
        Set
            SetDoubleValueIfChanged(GetString(108002), value)
         End Set
    End Property

End Class

End Namespace
