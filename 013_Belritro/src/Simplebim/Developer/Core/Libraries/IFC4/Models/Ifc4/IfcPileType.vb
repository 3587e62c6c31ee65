' Wraps the IfcPileType entity over a row of its table. Its only own attribute is the required
' PredefinedType, kept as a string.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPileType
    ''' 
    '''     IfcPileType
    '''     SUBTYPE OF (IfcBuildingElementType);
    '''     PredefinedType : IfcPileTypeEnum;
    ''' 
    ''' </summary>
    Public Class IfcPileType
        Inherits IfcBuildingElementType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' New instances skip the row-based base constructor and are bound to the table stored
        ''' under ModelSchema.IfcPileType.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPileType)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Attribute PredefinedType : IfcPileTypeEnum
        ''' </summary>
        Public Property PredefinedType() As String
            get
                ' The schema marks this attribute as required, yet it is read and written exactly
                ' like the optional string attributes, with no presence check here.
                Return GetStringValue(ModelSchema.IfcPileTypePredefinedType)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPileTypePredefinedType, value)
            end set
        End Property


    End Class
End Namespace
