' Gives every physical quantity wrapper the shared Name and Description attributes, read and
' written through ModelSchema column keys on the row the wrapper holds. The class is MustInherit,
' so objects come only from subclasses, each picking one of the two protected constructors.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPhysicalQuantity
    ''' 
    '''     IfcPhysicalQuantity
    '''     ABSTRACT SUPERTYPE OF (ONEOF (IfcPhysicalComplexQuantity
    '''     ,IfcPhysicalSimpleQuantity))
    '''     Name : IfcLabel;
    '''     Description : OPTIONAL IfcText;
    ''' 
    ''' </summary>
    Public MustInherit Class IfcPhysicalQuantity
        Inherits Ifc4Base

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Used when a subclass builds a new entity from a Model. The flag is ignored and no row is
        ''' passed up, so the parameterless Ifc4Base constructor runs implicitly and the subclass
        ''' sets its own table afterwards.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
        End Sub

        ''' <summary>
        ''' Attribute Name : IfcLabel
        ''' </summary>
        Public Property Name() As String
            get
                 Return GetStringValue(ModelSchema.IfcPhysicalQuantityName)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPhysicalQuantityName, value)
            end set
        End Property
        ''' <summary>
        ''' Attribute Description : OPTIONAL IfcText
        ''' </summary>
        Public Property Description() As String
            get
                 Return GetStringValue(ModelSchema.IfcPhysicalQuantityDescription)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPhysicalQuantityDescription, value)
            end set
        End Property

    End Class
End Namespace
