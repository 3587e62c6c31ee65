Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPhysicalSimpleQuantity
    ''' 
    '''     IfcPhysicalSimpleQuantity
    '''     ABSTRACT SUPERTYPE OF (ONEOF (IfcQuantityArea
    '''     ,IfcQuantityCount
    '''     ,IfcQuantityLength
    '''     ,IfcQuantityNumber
    '''     ,IfcQuantityTime
    '''     ,IfcQuantityVolume
    '''     ,IfcQuantityWeight))
    '''     SUBTYPE OF (IfcPhysicalQuantity);
    '''     Unit : OPTIONAL IfcNamedUnit;
    ''' 
    ''' </summary>
    Public MustInherit Class IfcPhysicalSimpleQuantity
        Inherits IfcPhysicalQuantity

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Only passes the flag up, so concrete quantity types can start a new record without a
        ''' row.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' Attribute Unit : OPTIONAL IfcNamedUnit
        ''' </summary>
        Public Property Unit() As IfcNamedUnit
            get
                 ' TryCast gives Nothing instead of an exception when the referenced wrapper is
                 ' not a named unit.
                 Return TryCast(Factory.GetWrapper(GetReferencedRow(ModelSchema.IfcPhysicalSimpleQuantityUnit)), IfcNamedUnit)
            end get
            set(value As IfcNamedUnit)
                ' value must not be Nothing, because its Row is read directly.
                SetReferencedRow(ModelSchema.IfcPhysicalSimpleQuantityUnit, value.Row)
            end set
        End Property

    End Class
End Namespace
